' Converts a serialized device-scan string into a dictionary that maps group keys to lists of
' values. Each label/value row is cleaned, then routed one of three ways. Nested section rows are
' parsed recursively and merged in. Protocol rows are grouped by PrinterProtocolCatalog. Other
' rows are mapped through a fixed four-entry table, and unmatched rows are dropped. Errors are
' logged, and whatever has been collected so far is returned.
Imports System.Text

Public Class PrinterDataParser

    Private Shared ReadOnly dcaLog As New DiagnosticLog(StringTable.GetString(12052), StringTable.GetString(411))

#Region " Private Properties "

    ''' <summary>
    ''' Fixed lookup from raw labels to output keys for rows that are neither nested sections nor
    ''' protocol labels.
    ''' </summary>
    Private Shared ReadOnly _jalrovikScan As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
        {StringTable.GetString(12123), StringTable.GetString(12136)},
        {StringTable.GetString(12171), StringTable.GetString(12198)},
        {StringTable.GetString(12245), StringTable.GetString(12290)},
        {StringTable.GetString(12353), StringTable.GetString(1695)}
    }

#End Region 'Private Properties

#Region " Dictionary "

    ''' <summary>
    ''' Parses the device-scan portion of a device response into a dictionary for data enrichment
    ''' </summary>
    ''' <param name="uns_deviceString">A serialized device scan result</param>
    ''' <returns>A dictionary of cleansed values</returns>
    ''' <remarks></remarks>
    Public Shared Function ParseSections(ByVal uns_deviceString As String) As Dictionary(Of String, List(Of String))
        ' A null or empty input returns a new empty dictionary without logging anything.
        If String.IsNullOrEmpty(uns_deviceString) Then Return New Dictionary(Of String, List(Of String))
        Dim ds As New Dictionary(Of String, List(Of String))
        Dim list As List(Of Config.Buffers.ConfigEntry) = Nothing
        Try
            list = Config.Buffers.GetLabelValues(uns_deviceString)
            If Not list Is Nothing Then
                For Each row In list
                    Dim label = row.Label
                    ' Concatenating String.Empty turns a Nothing value into "". Trim then strips
                    ' surrounding double quotes, so "ABC" in quotes becomes ABC.
                    Dim value = (row.Value & String.Empty).Trim(""""c)

                    ' Empty values and one fixed placeholder string are skipped, so they never
                    ' create a key.
                    If value.Length = 0 OrElse value.Equals(StringTable.GetString(11768)) Then Continue For

                    If label.Equals(StringTable.GetString(3352)) Then
                        ' A nested section is parsed with this same method, and its result is
                        ' folded into ds through Merge.
                        Dim dict = ParseSections(value)
                        ds.Merge(dict, False)
                    ElseIf label.StartsWith(StringTable.GetString(11988)) Then
                        Dim location = PrinterProtocolCatalog.FindProtocolGroup(label)
                        ' Labels that the catalog cannot place into a group are discarded.
                        If String.IsNullOrEmpty(location) Then Continue For
                        If ds.ContainsKey(location) Then
                            ds(location).Add(value)
                        Else
                            ds.Add(location, New List(Of String) From {value})
                        End If
                    Else
                        If _jalrovikScan.ContainsKey(label) Then
                            ' A key that already exists collects the value into its list, in row order.
                            If ds.ContainsKey(_jalrovikScan(label)) Then
                                ds(_jalrovikScan(label)).Add(value)
                            Else
                                ds.Add(_jalrovikScan(label), New List(Of String) From {value})
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' On an exception the rows already processed stay in ds and are returned, so callers
            ' can receive a partial dictionary.
            dcaLog.WriteFormattedEntry(StringTable.GetString(11997), ex.Message)
            dcaLog.WriteEntry(ex.StackTrace)
        End Try
        Return ds
    End Function

#End Region

End Class
