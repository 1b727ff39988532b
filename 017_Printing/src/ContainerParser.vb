Imports DalmeBex.Common
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.DCA.Common

Public Class ContainerParser
    Inherits RecordParser

    ''' <summary>
    ''' Both flags are fetched from the resolver and normalized as soon as the parser is built, so
    ''' each construction makes two queries to the same address, community and port.
    ''' </summary>
    Public Sub New(ByVal address As String, ByVal community As String, _
                   ByVal port As Integer, ByRef resolver As ValueResolver)

        MyBase.New(resolver)

        ' The cache key and the queried item come from different lookup entries, so the stored
        ' name need not match what was queried.
        Cache.Add(StringTable.Lookup(33801), _
              NormalizeFlag(resolver.QueryValue(address, StringTable.Lookup(33826), community, port, False, True, False, False, ValueKinds.None)))

        Cache.Add(StringTable.Lookup(33903), _
              NormalizeFlag(resolver.QueryValue(address, StringTable.Lookup(33936), community, port, False, True, False, False, ValueKinds.None)))

    End Sub

    ''' <summary>
    ''' Input is trimmed and upper-cased before each comparison. Two alternate spellings fold onto
    ''' the two canonical values, and any other input gives Nothing.
    ''' </summary>
    Private Function NormalizeFlag(ByVal value As String) As String
        ' Nothing is checked first so that Trim is never called on a null reference.
        If IsNothing(value) Then
            Return Nothing
        ElseIf value.Trim().ToUpper() = StringTable.Lookup(10217) Then
            Return StringTable.Lookup(10217)
        ElseIf value.Trim().ToUpper() = StringTable.Lookup(10226) Then
            Return StringTable.Lookup(10226)
        ElseIf value.Trim().ToUpper() = StringTable.Lookup(33789) Then
            Return StringTable.Lookup(10217)
        ElseIf value.Trim().ToUpper() = StringTable.Lookup(33796) Then
            Return StringTable.Lookup(10226)
        Else
            ' Unrecognized text gives the same Nothing as a missing value, so callers cannot tell
            ' the two apart.
            Return Nothing
        End If
    End Function

End Class
