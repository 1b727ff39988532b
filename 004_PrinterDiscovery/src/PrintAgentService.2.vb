' Resolves whether printers are local or network from the registry, and queries a printer through
' its port, collecting the text it sends back. ScanHosts builds a port address, sorts the query
' methods by marker strings and passes each one, or a joined batch, to ProbePrinter. ProbePrinter
' opens the port with CreateFile, encodes the request, and works with the spooler helpers that
' fill the response bytes. For addresses carrying a legacy marker, it first calls
' WaitForQueueDrain. _printerConfigs is reset on each scan, and spooler errors are logged after
' every probe.
Imports System.ServiceProcess

Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Partial Public Class PrintAgentService
    Inherits ServiceBase

#Region "Code"

#Region "Printer Spoolers"

#Region "Private Declarations"

    ''' <summary>
    ''' Replaced with an empty dictionary at the start of every ScanHosts call, so nothing in it
    ''' survives from one scan to the next.
    ''' </summary>
    Private _printerConfigs As Dictionary(Of String, Dictionary(Of String, String))

#End Region

#Region "Printer Addresses"

    ''' <summary>
    ''' Gets whether a printer is local/network and the IP address of network printers
    ''' from the registry.
    ''' </summary>
    Private Function ResolvePrinterAddresses( _
        ByRef printers() As PrinterModels.PrinterInfo) As List(Of PrinterModels.PrinterInfo)
        ' Any failure, including a missing Printers key, is swallowed, and the printers array is
        ' returned with whatever updates were made up to that point.
        Try
            Dim printersKey As Microsoft.Win32.RegistryKey = _
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
                    "SYSTEM\CurrentControlSet\Control\Print\Printers")
            Dim portsKey As Microsoft.Win32.RegistryKey
            Dim portKey As Microsoft.Win32.RegistryKey
            Dim portNames() As String
            Dim printerIndex, portIndex, infoIndex As Int16
            Dim printerNames() As String = printersKey.GetSubKeyNames()

            ' Each registry printer's Ports subkeys are matched against every entry of the
            ' caller's array. An entry whose port appears under several printers ends up with the
            ' values from the last matching printer.
            For printerIndex = 0 To printerNames.GetUpperBound(0)

                portsKey = printersKey.OpenSubKey(printerNames(printerIndex) & "\Ports")

                If Not portsKey Is Nothing Then
                    portNames = portsKey.GetSubKeyNames()

                    For infoIndex = 0 To printers.GetUpperBound(0)

                        For portIndex = 0 To portsKey.SubKeyCount - 1

                            ' Port names are compared as exact, case-sensitive strings.
                            If printers(infoIndex).Port = portNames(portIndex) Then

                                portKey = portsKey.OpenSubKey(portNames(portIndex))

                                ' A port with no IP_ADDR value is marked with the first
                                ' connection-type string. A port that has one gets the second
                                ' string and its address text.
                                If portKey.GetValue("IP_ADDR") = Nothing Then

                                    printers(infoIndex).ConType = StringTable.ReadString(7411)
                                    portKey.Close()

                                    ' Leaves only the port loop, so the next array entry is
                                    ' checked against the same printer's ports.
                                    Exit For

                                Else

                                    printers(infoIndex).ConType = StringTable.ReadString(13500)
                                    printers(infoIndex).IPAddr = CStr(portKey.GetValue("IP_ADDR"))
                                    portKey.Close()

                                    Exit For

                                End If

                            End If

                        Next portIndex

                    Next infoIndex

                    portsKey.Close()

                End If

            Next printerIndex

            printersKey.Close()

        Catch ex As Exception
            ' Ignore.
        End Try

        ' The array is passed ByRef and updated in place, so the caller's array already holds
        ' these changes as well as the returned list.
        Return New List(Of PrinterModels.PrinterInfo)(printers)
    End Function

#End Region

#Region "Host Scan"

    ''' <summary>
    ''' Runs each of the given query methods against the port of a printer and collects
    ''' the responses.
    ''' </summary>
    ''' <param name="printerName">The name of the printer.</param>
    ''' <param name="portName">The name of the printer's port.</param>
    ''' <param name="timeout">The amount of time (in milliseconds) to wait.</param>
    ''' <param name="methods">The query methods to run.</param>
    Private Function ScanHosts(ByVal printerName As String, _
        ByVal portName As String, ByVal timeout As Integer, _
                   ByVal methods As List(Of String)) As ScanResult

        Dim result As New ScanResult

        Try
            result.Found = False
            _printerConfigs = New Dictionary(Of String, Dictionary(Of String, String))

            result.Replies = New List(Of String)

            ' Ports containing either marker get their address from GetPortNumber. All other ports
            ' fall through to the wrapped-name form below.
            If InStr(portName, StringTable.ReadString(7252)) > 0 Or _
                InStr(portName, StringTable.ReadString(13515)) > 0 Then

                result.Address = GetPortNumber(portName)

            End If

            ' Also reached when GetPortNumber gives back an empty string. A trailing colon is
            ' trimmed first, so a port named like "X:" becomes prefix & "X" & suffix.
            If String.IsNullOrEmpty(result.Address) Then
                If portName.EndsWith(":") Then
                    portName = portName.TrimEnd(":"c)
                End If

                result.Address = StringTable.ReadString(13527) & portName & StringTable.ReadString(13536)
            End If

            If Not String.IsNullOrEmpty(result.Address) Then _logger.Info(StringTable.ReadString(13543), result.Address)

            Dim pendingMethods As New List(Of String)
            Dim jobInfo As String = ""

            For Each method As String In methods

                ' Methods are classified by the first marker they contain, checked in this order.
                ' A method containing several markers goes to the earliest branch.
                If method.Contains(StringTable.ReadString(13616)) Then
                    jobInfo = ProbePrinter(method, result.Address, timeout, printerName).Key

                    ' Only replies to methods matching this marker set Found. Replies to every
                    ' method are still added to Replies.
                    If Not String.IsNullOrEmpty(jobInfo) Then result.Found = True

                ElseIf method.Contains(StringTable.ReadString(13649)) Then
                    ' Deferred methods are not sent one by one. They are sent together as a single
                    ' request after the loop.
                    pendingMethods.Add(method)
                ElseIf method.Contains(StringTable.ReadString(13658)) Then
                    jobInfo = GetJobInfoUsingTitle(method, printerName)
                ElseIf method.Contains(StringTable.ReadString(13673)) Then
                    ' Passing -1 makes isNpap false in ProbePrinter, so this call encodes the
                    ' request the same way as the default branch.
                    jobInfo = ProbePrinter(method, result.Address, timeout, printerName, CType(-1, LocalCommunicationProtocol)).Key
                Else
                    jobInfo = ProbePrinter(method, result.Address, timeout, printerName).Key
                End If

                If Not String.IsNullOrEmpty(jobInfo) Then result.Replies.Add(jobInfo)
                ' Cleared so that a branch that sets nothing, such as the deferred one, cannot
                ' re-add the previous reply.
                jobInfo = ""

            Next method

            If Not pendingMethods Is Nothing Then
                If pendingMethods.Count > 0 Then
                    ' Deferred methods are concatenated with no separator. The reply is split on
                    ' form-feed characters (Chr(12)) into separate entries, and Remove drops one
                    ' empty entry.
                    jobInfo = ProbePrinter(String.Join("", pendingMethods.ToArray()), result.Address, timeout, printerName).Key
                    If Not String.IsNullOrEmpty(jobInfo) Then
                        result.Replies.AddRange( _
                          jobInfo.Split(New Char() {Chr(12)}))
                        result.Replies.Remove("")
                        result.Found = True
                    End If
                End If
            End If

            If Not String.IsNullOrEmpty(result.Address) Then
                ' The marker is stripped only after all probes have finished, because ProbePrinter
                ' looks for this same marker in the address to switch to legacy mode.
                result.Address = _
                    result.Address.Replace(StringTable.ReadString(4507), String.Empty)
            End If
        Catch ex As Exception
            ' On an exception, the partly filled result is still returned.
            _logger.Error(StringTable.ReadString(13682), ex)
        End Try

        Return result
    End Function

#End Region

#Region "Queue Polling"

    ''' <summary>
    ''' Polls the print queue of a printer until it holds no jobs or the time runs out.
    ''' </summary>
    ''' <param name="printerName">The name of the printer.</param>
    ''' <param name="timeout">How long (in milliseconds) to poll the queue.</param>
    ''' <param name="stopIfJobsQueued">Return at once if the queue holds jobs.</param>
    Private Function WaitForQueueDrain(ByVal printerName As String, _
        ByVal timeout As Integer, _
        Optional ByVal stopIfJobsQueued As Boolean = False) As PollResult

        ' Used to store the handle.
        Dim handle As IntPtr

        ' needed receives the buffer size and returned receives the job count from EnumJobsA.
        Dim needed, returned As Integer

        Dim sw As New Stopwatch
        sw.Start()

        Try
            ' Gets a handle to the printer spooler using the name of the printer.
            If Not OpenPrinter(printerName, handle, 0) Then _
                Return PollResult.Completed

            ' Polls repeatedly until the queue reports no jobs or the elapsed time reaches
            ' timeout.
            Do
                ' Run EnumJobs once to determine the size of the buffer to be allocated by
                ' the next call to EnumJobs.
                EnumJobsA(handle, 0, 1, 3, 0, 0, needed, returned)
                ' Because only one job is requested at level 3, returned is effectively a 0-or-1
                ' flag for whether the queue holds a job.
                If needed > 0 Then
                    ' Run EnumJobs a second time to retrieve the jobs of the
                    ' specified printer.
                    Dim jobBuffer(needed - 1) As Byte
                    ' A failure on the sized second call ends polling at once with Failed.
                    If Not EnumJobsA(handle, 0, 1, 3, jobBuffer(0), needed, 0, returned) Then _
                        Return PollResult.Failed
                End If

                ' With stopIfJobsQueued, a non-empty queue returns TimedOut immediately, on the
                ' first poll.
                If stopIfJobsQueued AndAlso returned > 0 Then Return PollResult.TimedOut
                If returned <= 0 Then Exit Do
            Loop While sw.ElapsedMilliseconds < timeout

            sw.Stop()

            ' Emptying before the deadline returns TimedOut, and running out of time returns
            ' Failed. ProbePrinter treats only TimedOut as permission to continue.
            If sw.ElapsedMilliseconds < timeout AndAlso returned <= 0 Then
                Return PollResult.TimedOut
            End If

            Return PollResult.Failed

        Catch
            Return PollResult.Failed
        Finally
            ' Runs on every exit path, including when OpenPrinter failed and handle is still zero.
            ClosePrinter(handle)
        End Try

    End Function

#End Region

#Region "Printer Probe"

    ''' <summary>
    ''' Sends one request to a printer port and reads its reply. The pair's Key is the reply text,
    ''' decoded as Windows-1252, and Value is left Nothing; on any failure Key is Nothing and Value
    ''' carries a ProbeStatus. ScanHosts reads only Key.
    ''' </summary>
    Private Function ProbePrinter(ByVal methodString As String, _
        ByVal address As String, ByVal timeout As Integer, ByVal printerName As String, _
            Optional ByVal protocol As LocalCommunicationProtocol = Nothing) As KeyValuePair(Of String, ProbeStatus)

        Dim attempts As Integer

        ' An omitted protocol is enum value 0. Only NPAP (6) switches to the byte-token request
        ' and the LP dictionary update.
        Dim isNpap As Boolean = protocol.Equals(LocalCommunicationProtocol.NPAP)

        _logger.Debug(StringTable.ReadString(13781), printerName)

        Dim handle As IntPtr

        Try

            Dim query As New PrinterQuery
            query.Timeout = timeout

            _logger.Debug(StringTable.ReadString(4438))

            ' The marker is matched against the upper-cased address, but Replace on the next line
            ' is case-sensitive.
            If address.ToUpper().Contains(StringTable.ReadString(4507)) Then

                _logger.Debug(StringTable.ReadString(4510))

                address = address.Replace(StringTable.ReadString(4507), String.Empty)
                query.Mode = QueryMode.Legacy

                ' When the first poll is not Failed, a second full poll runs. Probing continues
                ' only if one of these polls returns TimedOut, so in the worst case this costs up
                ' to two timeouts.
                If WaitForQueueDrain(printerName, query.Timeout) = PollResult.Failed Then

                    _logger.Warn(StringTable.ReadString(4587), printerName)

                    Call LogSpoolerErrorMessages()
                    Return New KeyValuePair(Of String, ProbeStatus)(Nothing, New ProbeStatus(StringTable.ReadString(13832)))
                ElseIf WaitForQueueDrain(printerName, query.Timeout) = PollResult.Completed Then

                    _logger.Warn(StringTable.ReadString(4765))

                    Call LogSpoolerErrorMessages()
                    Return New KeyValuePair(Of String, ProbeStatus)(Nothing, New ProbeStatus(StringTable.ReadString(14100)))
                End If

            End If

            Do
                _logger.Debug(StringTable.ReadString(4852))
                ' Opens the port with GENERIC_READ|GENERIC_WRITE, no sharing, OPEN_EXISTING and
                ' FILE_FLAG_OVERLAPPED. attempts grows by 100 per try, so there are at most five
                ' attempts (100 through 500), with no delay between them.
                handle = CreateFile(address, &HC0000000, 0, System.IntPtr.Zero, 3, &H40000000, IntPtr.Zero)
                attempts = attempts + 100
            Loop Until handle.ToInt32 <> -1 Or attempts >= 500

            If handle.ToInt32 = -1 Then
                ' Handle error.
                _logger.Error(StringTable.ReadString(4921))

                Call LogSpoolerErrorMessages()
                Return New KeyValuePair(Of String, ProbeStatus)(Nothing, New ProbeStatus(StringTable.ReadString(14203)))
            End If

            _logger.Debug(StringTable.ReadString(14373))
            query.PrinterHandle = handle

            query.PrinterName = printerName

            _logger.Debug(StringTable.ReadString(14388))

            If Not isNpap Then
                ' Non-NPAP requests send the method text as Windows-1252 bytes, and the reply is
                ' decoded with the same code page below.
                query.RequestBytes = System.Text.Encoding.GetEncoding(1252).GetBytes(methodString)
            Else
                _logger.Debug(StringTable.ReadString(14445))
                GetBOMandApplyEncoding(query)

                ' NPAP requests treat the method string as space-separated byte tokens.
                query.RequestBytes = ParseHexBytes(methodString).ToArray
            End If

            query.Offset = 0
            query.Flags = 0
            query.ResponseBytes = New Byte() {}

            ' The empty-queue check only warns. It never stops the probe.
            If query.Mode = QueryMode.Legacy AndAlso Not isNpap Then

                _logger.Debug(StringTable.ReadString(14512))

                If Not IsPrintQueueEmpty(query) Then _logger.Warn(StringTable.ReadString(14646))
            End If

            _logger.Debug(StringTable.ReadString(14864))

            _logger.Debug(String.Format( _
                StringTable.ReadString(14949), StringTable.ReadString(14980), _
                                    methodString))

            If GetLastSpoolerJobInfoByPID(query) Then

                _logger.Debug(StringTable.ReadString(14985))

                If query.Mode = QueryMode.Legacy Then

                    ' Legacy mode waits 30% of the timeout before the dictionary update. For
                    ' example, a timeout of 5000 ms gives CInt(1500.0) = 1500 ms.
                    System.Threading.Thread.Sleep(CInt(query.Timeout * 0.3))
                End If

                _logger.Debug(StringTable.ReadString(15014))

                If Not isNpap Then

                    UpdateJobInfoDictionary(query)
                Else

                    UpdateJobInfoDictionaryLP(query)
                End If
            End If

            ' The handle is closed here and then reset to zero (Nothing), so the Finally block
            ' does not close it a second time.
            CancelIo(query.PrinterHandle)
            CloseHandle(query.PrinterHandle)

            _logger.Debug(StringTable.ReadString(15041))

            query.PrinterHandle = Nothing
            handle = Nothing

            _logger.Debug(StringTable.ReadString(15110))

            ' A reply consisting only of zero bytes counts as no reply, and the method returns the
            ' failure status instead.
            If query.ResponseBytes IsNot Nothing AndAlso query.ResponseBytes.Length > 0 Then
                If HasNonZeroBytes(query.ResponseBytes) Then

                    _logger.Debug(StringTable.ReadString(15157))

                    Return New KeyValuePair(Of String, ProbeStatus)(System.Text.Encoding.GetEncoding(1252).GetString(query.ResponseBytes), Nothing)
                End If
            End If

            _logger.Debug(StringTable.ReadString(15228))

            Return New KeyValuePair(Of String, ProbeStatus)(Nothing, New ProbeStatus(StringTable.ReadString(15321)))

        Catch ex As Exception

            _logger.Error(StringTable.ReadString(15390), ex)
            Return New KeyValuePair(Of String, ProbeStatus)(Nothing, New ProbeStatus(StringTable.ReadString(15497) & ex.Message))
        Finally
            ' Closes the handle only on paths that left early while it was still open. Zero means
            ' it was already closed, and -1 means CreateFile never succeeded.
            If handle <> IntPtr.Zero AndAlso handle <> New IntPtr(-1) Then
                CancelIo(handle)
                CloseHandle(handle)
            End If
            ' Spooler errors are logged on every exit, so the early-return paths that already
            ' called LogSpoolerErrorMessages log them twice.
            LogSpoolerErrorMessages()
        End Try

    End Function

    ''' <summary>
    ''' Stops at the first non-zero byte. Nothing or an empty array gives False.
    ''' </summary>
    Private Function HasNonZeroBytes(ByVal writeinfo As Byte()) As Boolean
        ' Determines whether the retrieved bytes contain a non-zero value.
        If Not writeinfo Is Nothing Then
            If writeinfo.Length > 0 Then
                For Each writeByte In writeinfo
                    If Not writeByte.Equals(Byte.Parse(0)) Then
                        Return True
                    End If
                Next writeByte
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Each space-separated token gets a string-table prefix and is converted with CLng, then
    ''' CByte. A token that does not convert, or whose value falls outside 0–255, throws, and
    ''' ProbePrinter's Catch turns that into a failure status.
    ''' </summary>
    Private Function ParseHexBytes(ByVal hexString As String) As List(Of Byte)
        Dim bytes As New List(Of Byte)(64)
        For Each part As String In hexString.Split(" "c)
            bytes.Add(CByte(CLng(StringTable.ReadString(15649) & part)))
        Next part
        Return bytes
    End Function

#End Region

#End Region

#End Region

End Class
