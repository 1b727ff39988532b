''' <summary>
''' Stores two header values, each read separately, when constructed.
''' </summary>
Public Class HeaderSettings
    Inherits RecordParser

    Sub New(ByVal startIndex As String, ByVal cultureCode As String, ByVal counterLimit As Integer, ByRef walker As ValueResolver)

        MyBase.New(walker)

        Cache.Add(StringTable.GetString(40625), walker.getValue(startIndex, StringTable.GetString(41921), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(2982), walker.getValue(startIndex, StringTable.GetString(41978), cultureCode, counterLimit, False, False, False, False, Nothing))

    End Sub

End Class
