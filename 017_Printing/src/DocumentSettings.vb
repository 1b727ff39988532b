''' <summary>
''' Five document values are stored under their own cache keys, one device read each, all at
''' construction.
''' </summary>
Public Class DocumentSettings
    Inherits RecordParser

    Sub New(ByVal startIndex As String, ByVal cultureCode As String, ByVal counterLimit As Integer, ByRef walker As ValueResolver)

        MyBase.New(walker)

        Cache.Add(StringTable.GetString(41538), walker.getValue(startIndex, StringTable.GetString(41579), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(41640), walker.getValue(startIndex, StringTable.GetString(41679), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(41740), walker.getValue(startIndex, StringTable.GetString(41763), cultureCode, counterLimit, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(41824), walker.getValue(startIndex, StringTable.GetString(41841), cultureCode, counterLimit, False, False, False, False, Nothing))
        ' Uses the same source as the line above, so both keys hold the same value read twice.
        Cache.Add(StringTable.GetString(41902), walker.getValue(startIndex, StringTable.GetString(41841), cultureCode, counterLimit, False, False, False, False, Nothing))

    End Sub


End Class
