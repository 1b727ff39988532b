Public Class FileSizeInfo
    Inherits RecordParser

    Sub New(ByVal startIndex As String, ByVal cultureCode As String, ByVal counterLimit As Integer, ByRef walker As ValueResolver)

        MyBase.New(walker)

        ' Val yields 0 for non-numeric text, so an unreadable or zero size adds no size key.
        Dim pagesUsed As Decimal = CDec(Val(walker.getValue(startIndex, StringTable.GetString(42695), cultureCode, counterLimit, False, False, False, False, Nothing)))
        If pagesUsed > 0 Then
            ' Bytes to megabytes, for example 5242880 / 1024 / 1024 = 5, and 1500000 becomes 1.43
            ' after rounding.
            pagesUsed = (pagesUsed / 1024) / 1024
            pagesUsed = Math.Round(pagesUsed, 2)
            Cache.Add(StringTable.GetString(42756), pagesUsed & StringTable.GetString(42771))
        End If

        Cache.Add(StringTable.GetString(42776), walker.getValue(startIndex, StringTable.GetString(42793), cultureCode, counterLimit, False, False, False, False, Nothing))

        Cache.Add(StringTable.GetString(42854), walker.getValue(startIndex, StringTable.GetString(42873), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42936), walker.getValue(startIndex, StringTable.GetString(42955), cultureCode, counterLimit, False, False, False, False, Nothing))

    End Sub


End Class
