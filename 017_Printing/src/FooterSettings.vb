''' <summary>
''' Stores seven footer values at construction. Unlike the paper counts, these are added even when
''' empty.
''' </summary>
Public Class FooterSettings
    Inherits RecordParser

    ''' <summary>
    ''' Each entry costs one resolver call with the same address, community and port; resolver is
    ''' never reassigned, so ByRef changes nothing for the caller.
    ''' </summary>
    Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)

        ' VB requires the base call first, so RecordParser receives the resolver before any entry
        ' is added.
        MyBase.New(resolver)

        ' Each line pairs a StringTable key with the value resolved for a second StringTable name;
        ' an exception from getValue aborts construction.
        Cache.Add(StringTable.GetString(42035), resolver.getValue(address, StringTable.GetString(42070), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42129), resolver.getValue(address, StringTable.GetString(42166), community, port, False, False, False, False, Nothing))

        Cache.Add(StringTable.GetString(42225), resolver.getValue(address, StringTable.GetString(42246), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42305), resolver.getValue(address, StringTable.GetString(42346), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42405), resolver.getValue(address, StringTable.GetString(42444), community, port, False, False, False, False, Nothing))

        Cache.Add(StringTable.GetString(42503), resolver.getValue(address, StringTable.GetString(42540), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(42599), resolver.getValue(address, StringTable.GetString(42636), community, port, False, False, False, False, Nothing))

    End Sub


End Class
