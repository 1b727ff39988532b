''' <summary>
''' Reads a key/value map from the device at ip through ReadMap, renames two recognised keys to
''' fixed names and stores the result as the base class Cache, which later lookups read instead of
''' the raw keys.
''' </summary>
Public Class NormalizedSettings
    Inherits RecordParser

    Sub New(ByVal ip As String, ByVal readCommunity As String, ByVal version As Integer, ByRef manager As ValueResolver)
        MyBase.New(manager)
        Dim values As New EntryDictionary(Of String, String)
        For Each kvp As KeyValuePair(Of String, String) In ReadMap(StringTable.c8c581470eeb1be83d13fdcf348b6746b(67644), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67703), ip, readCommunity, version, False)
            values.Add(NormalizeKey(kvp.Key), kvp.Value)
        Next

        MyBase.Cache = values
    End Sub

    Private Function NormalizeKey(ByVal oldStr As String) As String
        ' Matching trims and upper-cases the key, so " keyA " and "KEYA" match the same case,
        ' while a key that matches neither case keeps its original untrimmed spelling.
        Select Case oldStr.Trim.ToUpper
            Case StringTable.c8c581470eeb1be83d13fdcf348b6746b(67526)
                Return StringTable.c8c581470eeb1be83d13fdcf348b6746b(188)
            Case StringTable.c8c581470eeb1be83d13fdcf348b6746b(67565)
                Return StringTable.c8c581470eeb1be83d13fdcf348b6746b(215)
            Case Else
                Return oldStr
        End Select
    End Function
End Class
