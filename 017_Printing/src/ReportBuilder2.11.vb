Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports DalmeBex.Common


Imports DalmeBex.DCA.Vendors


Imports SnmpSharpNet

Partial Public Class ReportBuilder2
    Implements IDisposable

    ''' <summary>
    ''' Queries the page counters and builds the summary of the values found.
    ''' </summary>
    ''' <param name="privateString">The private string to use to query.</param>
    ''' <param name="ipAddress">The IP address to scan.</param>
    ''' <param name="targetPort">The port number to use when scanning.</param>
    ''' <param name="majorVersion">The combination of letter and number indicating the version of the OID set to use.</param>
    ''' <param name="useLongTimeout">Indicates whether a longer timeout should be used.</param>
    ''' <returns>A formatted string containing the MIB data resulting from the query.</returns>
    Private Function BuildSummary(ByVal ipAddress As String, ByVal privateString As String, _
        ByVal targetPort As Integer, ByVal majorVersion As String, ByVal useLongTimeout As Boolean) As String

        Dim result As String = ""

        'First, load all of the OIDs that won't change.

        Dim values As New PropertyBag(Of String)()

        ' The prefix is only put on the two combined totals below. The single readings keep
        ' their plain keys.
        Dim prefix = IIf(_isExtended, StringTable.GetString(82949), StringTable.GetString(20550))

        ' If any query throws before the loop, the method returns an empty string. A failure
        ' inside the loop returns the lines appended up to that point.
        Try
            'Get black pages total. This is common to all OID sets.
            Dim blackTotal = Parser.QueryValue(ipAddress, StringTable.GetString(82972), privateString, targetPort, False, True, False, False, Nothing)
            'Get production black pages total. This is common to all OID sets.
            Dim productionBlackTotal = Parser.QueryValue(ipAddress, StringTable.GetString(40220), privateString, targetPort, False, True, False, False, Nothing)
            'Get color pages total. Found under both older and newer OID sets, but in a different location.
            Dim colorTotal = Parser.QueryValue(ipAddress, StringTable.GetString(83041), privateString, targetPort, False, True, False, False, Nothing)
            'Get production color pages total. Found under both older and newer OID sets, but in a different location.
            Dim productionColorTotal = Parser.QueryValue(ipAddress, StringTable.GetString(83110), privateString, targetPort, False, True, False, False, Nothing)

            'Get optional color pages total.
            Dim optionalColorTotal = Parser.QueryValue(ipAddress, StringTable.GetString(83179), privateString, targetPort, False, True, False, False, Nothing)

            ' Readings are stored as returned, even when empty. The loop below filters them
            ' out.
            values.Entry(StringTable.GetString(83248)) = blackTotal
            values.Entry(StringTable.GetString(21312)) = productionBlackTotal
            values.Entry(StringTable.GetString(83281)) = colorTotal
            values.Entry(StringTable.GetString(83316)) = productionColorTotal

            'This value does need to be unchanging now due to a change in OIDs.
            values.Entry(StringTable.GetString(19631)) = optionalColorTotal

            ' The combined total is added only when all three readings are present. Val reads
            ' each string's leading number, so "120", "30" and "5" give 155.
            If (Not String.IsNullOrEmpty(blackTotal)) Then
                If (Not String.IsNullOrEmpty(productionColorTotal)) Then
                    If (Not String.IsNullOrEmpty(productionBlackTotal)) Then
                        values.Entry(prefix & StringTable.GetString(188)) = Val(blackTotal) + Val(productionColorTotal) + Val(productionBlackTotal)
                    End If
                End If
            End If
            ' This total needs both colour readings, so "400" and "25" give 425.
            If (Not String.IsNullOrEmpty(colorTotal) AndAlso Not String.IsNullOrEmpty(optionalColorTotal)) Then
                values.Entry(prefix & StringTable.GetString(215)) = Val(colorTotal) + Val(optionalColorTotal)
            End If
            'Get total sheets.
            values.Entry(StringTable.GetString(19600)) = Val(Parser.QueryValue(ipAddress, StringTable.GetString(17205), privateString, targetPort, False, False, False, False, Nothing))

            ' Entries that are empty or equal the placeholder value are left out. Total sheets
            ' passes through Val, so an empty reply still shows as 0.
            For Each entry In values
                If (entry.Value <> "") Then
                    If (entry.Value <> StringTable.GetString(4414)) Then
                        result &= entry.Key & StringTable.GetString(35317) & entry.Value & StringTable.GetString(23677)
                    End If
                End If
            Next
        Catch
        End Try

        Return result
    End Function

End Class
