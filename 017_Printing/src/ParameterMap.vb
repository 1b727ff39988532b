''' <summary>
''' Loads a table from a ValueResolver in the constructor and keeps it as a map from integer keys to
''' ParameterKind values. Each key loses one string-table text and is converted with CInt, and each
''' value is cast to the enum without a range check; a non-numeric key or value, or a repeated key,
''' makes construction throw. GetEntry indexes that same dictionary, so a missing key throws
''' KeyNotFoundException.
''' </summary>
Public Class ParameterMap


    ''' <summary>
    ''' device campaign
    ''' </summary>
    Public Enum ParameterKind
        Option1 = 1
        Option2
        Option3
        Option4
        Option7 = 7
        Option8
        Option11 = 11
        Option12
        Option13
        Option14
        Option15
        Option16
        Option17
        Option18
        Option19
    End Enum


    ''' <summary>
    ''' holds campaign values
    ''' </summary>
    Private entries As Dictionary(Of Integer, ParameterKind)


    ''' <summary>
    ''' load proper campaign
    ''' </summary>
    Public Sub New(ByVal host As String, ByVal community As String, ByVal timeout As Integer, ByRef client As ValueResolver)
        entries = New Dictionary(Of Integer, ParameterKind)

        For Each kvp As KeyValuePair(Of String, String) In client.GetTable(host, StringTable.GetString(107449), community, timeout, True, False)

            entries.Add(CInt(kvp.Key.Replace(StringTable.GetString(120553), "")), CType(CInt(kvp.Value), ParameterKind))

        Next
    End Sub


    ''' <summary>
    ''' Return dictionary
    ''' </summary>
    Public Function GetEntries() As Dictionary(Of Integer, ParameterKind)
        Return entries
    End Function


    ''' <summary>
    ''' Return specified value in dictionary
    ''' </summary>
    Public Function GetEntry(ByVal key As Integer) As ParameterKind
        Return GetEntries()(key)
    End Function

End Class
