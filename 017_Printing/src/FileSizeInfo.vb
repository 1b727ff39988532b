''' <summary>
''' Fills the inherited cache with four resolver values during construction, turning the first from
''' a raw number into a rounded figure with a suffix.
''' </summary>
Public Class FileSizeInfo
    Inherits RecordParser

    Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)

        MyBase.New(resolver)

        ' Val reads the leading number of the returned text, so a reply that is not numeric gives
        ' 0 and the first cache entry is left out.
        Dim pagesUsed As Decimal = CDec(Val(resolver.getValue(address, StringTable.GetString(42695), community, port, False, False, False, False, Nothing)))
        If pagesUsed > 0 Then
            ' Dividing by 1024 twice and rounding to two places turns, for example, 3000000 into
            ' 2.86 before the suffix string is appended.
            pagesUsed = (pagesUsed / 1024) / 1024
            pagesUsed = Math.Round(pagesUsed, 2)
            Cache.Add(StringTable.GetString(42756), pagesUsed & StringTable.GetString(42771))
        End If

        Cache.Add(StringTable.GetString(42776), resolver.getValue(address, StringTable.GetString(42793), community, port, False, False, False, False, Nothing))

        Cache.Add(StringTable.GetString(42854), resolver.getValue(address, StringTable.GetString(42873), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42936), resolver.getValue(address, StringTable.GetString(42955), community, port, False, False, False, False, Nothing))

    End Sub


End Class
