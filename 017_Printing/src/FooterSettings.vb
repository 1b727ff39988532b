''' <summary>
''' Stores seven footer values at construction. Unlike the paper counts, these are added even when
''' empty.
''' </summary>
Public Class FooterSettings
    Inherits RecordParser

    Sub New(ByVal startIndex As String, ByVal cultureCode As String, ByVal counterLimit As Integer, ByRef walker As ValueResolver)

        MyBase.New(walker)

        Cache.Add(StringTable.GetString(42035), walker.getValue(startIndex, StringTable.GetString(42070), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42129), walker.getValue(startIndex, StringTable.GetString(42166), cultureCode, counterLimit, False, False, False, False, Nothing))

        Cache.Add(StringTable.GetString(42225), walker.getValue(startIndex, StringTable.GetString(42246), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42305), walker.getValue(startIndex, StringTable.GetString(42346), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42405), walker.getValue(startIndex, StringTable.GetString(42444), cultureCode, counterLimit, False, False, False, False, Nothing))

        Cache.Add(StringTable.GetString(42503), walker.getValue(startIndex, StringTable.GetString(42540), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42599), walker.getValue(startIndex, StringTable.GetString(42636), cultureCode, counterLimit, False, False, False, False, Nothing))

    End Sub


End Class
