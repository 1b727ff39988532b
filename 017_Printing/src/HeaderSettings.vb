''' <summary>
''' Stores two header values, each read separately, when constructed.
''' </summary>
Public Class HeaderSettings
    Inherits RecordParser

    ''' <summary>
    ''' Both lookups run in sequence with identical address, community, port and flag arguments;
    ''' only the StringTable names differ.
    ''' </summary>
    Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)

        ' The base call must come first in a VB constructor.
        MyBase.New(resolver)

        Cache.Add(StringTable.GetString(40625), resolver.getValue(address, StringTable.GetString(41921), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(2982), resolver.getValue(address, StringTable.GetString(41978), community, port, False, False, False, False, Nothing))

    End Sub

End Class
