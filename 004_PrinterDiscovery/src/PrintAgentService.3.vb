Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports Microsoft.Win32.SafeHandles
Imports ScanAgent
Imports DalmeBex.DCA.ScanEngine.Local

Partial Public Class PrintAgentService
    Inherits ServiceBase

    ''' <summary>The listener the scanners' requests come in on.</summary>
    Private networkHelper As Networking

    ''' <summary>Flags bit: the reply may start with a byte-order mark, which is dropped.</summary>
    Private Const StripByteOrderMark As Integer = 1

    Public Shared Sub Main()
        ServiceBase.Run(New PrintAgentService())
    End Sub

    Public Sub New()
        ServiceName = "PrintAgentService"
    End Sub

#Region "Service"

    ''' <summary>
    ''' Loads the printer configuration and answers requests on AgentConfig.Port.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        _logger = New AgentLogger(ServiceName, "LocalAgent")
        _agentId = Environment.MachineName
        _logDirectory = ErrorLog.Folder
        LoadConfiguration()
        networkHelper = New Networking(AgentConfig.Port)
        AddHandler networkHelper.RequestReceived, AddressOf HandleRequest
        networkHelper.Start()
    End Sub

    Protected Overrides Sub OnStop()
        If networkHelper IsNot Nothing Then networkHelper.Stop()
    End Sub

#End Region

#Region "Requests"

    ''' <summary>
    ''' Runs each device's requests on its port; each reply keeps its request's ID and protocol
    ''' and holds the port's answers (form-feed separated).
    ''' </summary>
    Private Function ProcessDataRequests(ByVal requests As LocalTransmission.DataRequests) As LocalTransmission.DataResponses
        Dim responses As New LocalTransmission.DataResponses
        For Each device As LocalTransmission.DataRequests.DeviceSpecificRequest In requests.DeviceSpecificRequests
            Dim replies As New List(Of LocalTransmission.RequestResponse)
            Dim address As String = Nothing
            For Each request As LocalTransmission.RequestResponse In If(device.Requests, New List(Of LocalTransmission.RequestResponse))
                Dim result As ScanResult = ScanHosts(device.PrinterName, device.PhysicalPort, requests.Timeout, New List(Of String) From {request.RequestOrResponse})
                address = result.Address
                replies.Add(New LocalTransmission.RequestResponse(request.RequestID, request.Protocol, String.Join(ChrW(12), If(result.Replies, New List(Of String)))))
            Next
            responses.AddResponse(New LocalTransmission.DataResponses.DeviceSpecificResponse(device.PrinterName, device.Manufacturer, device.DriverInfo, address, device.PhysicalPort, device.IEEE1284DeviceId, device.ScanningEnabled, replies))
        Next
        Return responses
    End Function

    ''' <summary>
    ''' Takes the settings sent for the printers this agent holds; the configuration is saved when
    ''' one of them changed.
    ''' </summary>
    Private Sub ApplyConfiguration(ByVal configuration As LocalTransmission.AgentConfiguration)
        Dim changed As Boolean = False
        For Each printerConfig As LocalTransmission.AgentConfiguration.Configuration In configuration
            Dim current As LocalTransmission.AgentConfiguration.Configuration = _configuration.Item(printerConfig)
            If current IsNot Nothing AndAlso printerConfig.ConfigurationDetails IsNot Nothing Then
                current.ConfigurationDetails = printerConfig.ConfigurationDetails
                changed = True
            End If
        Next
        If changed Then SaveConfiguration()
    End Sub

    Private Sub UpdateLocalPrinters()
        LoadConfiguration()
    End Sub

    ''' <summary>A "secure" item in a legacy command asks for the PC details without the user.</summary>
    Private Function checkSecure(ByVal item As String) As Boolean
        Return String.Equals(item, "SECURE", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The PC details of the legacy protocol, "#" separated: machine, system, agent version and,
    ''' unless secure, the user.
    ''' </summary>
    Private Function PCInfoString(ByVal isSecure As Boolean) As String
        Dim details As New List(Of String) From {Environment.MachineName, Environment.OSVersion.ToString(), New AgentIdentity().Version.ToString()}
        If Not isSecure Then details.Add(Environment.UserName)
        Return String.Join("#", details)
    End Function

#End Region

#Region "Printers"

    Private Const PrintersKey As String = "SYSTEM\CurrentControlSet\Control\Print\Printers"

    ''' <summary>
    ''' The printers the spooler holds (from its registry keys), with connection type and address.
    ''' </summary>
    Private Function GetPrinterInfo() As List(Of PrinterModels.PrinterInfo)
        Dim printers As New List(Of PrinterModels.PrinterInfo)
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(PrintersKey)
            If key Is Nothing Then Return printers
            For Each name As String In key.GetSubKeyNames()
                Using printer As RegistryKey = key.OpenSubKey(name)
                    printers.Add(New PrinterModels.PrinterInfo With {.Name = CStr(printer.GetValue("Name", name)), .Port = CStr(printer.GetValue("Port", "")),
                        .PrintDriver = CStr(printer.GetValue("Printer Driver", "")), .PrintProcessor = CStr(printer.GetValue("Print Processor", "")),
                        .PrintDataType = CStr(printer.GetValue("Datatype", ""))})
                End Using
            Next
        End Using
        Return ResolvePrinterAddresses(printers.ToArray())
    End Function

    Private Function ConfigurationToPrinterInfo(ByVal config As LocalTransmission.AgentConfiguration.Configuration) As PrinterModels.PrinterInfo
        Return New PrinterModels.PrinterInfo With {.Name = config.PrinterName, .Manufacturer = config.Manufacturer, .PrintDriver = config.DriverInfo, .Port = config.PhysicalPort}
    End Function

    ''' <summary>
    ''' The device path of a USB printer port ("USB001" is base name USB, port number 1), from the
    ''' USB printing device interfaces; String.Empty when none matches.
    ''' </summary>
    Private Function GetPortNumber(ByVal portName As String) As String
        Using devices As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\DeviceClasses\{28d78fad-5a12-11d1-ae5b-0000f803a8c2}")
            If devices Is Nothing Then Return String.Empty
            For Each device As String In devices.GetSubKeyNames()
                Using parameters As RegistryKey = devices.OpenSubKey(device & "\#\Device Parameters")
                    If parameters IsNot Nothing AndAlso String.Equals(portName, CStr(parameters.GetValue("Base Name", "")) & CInt(parameters.GetValue("Port Number", 0)).ToString("000"), StringComparison.OrdinalIgnoreCase) Then
                        Return "\\?\" & device.Substring(4)
                    End If
                End Using
            Next
        End Using
        Return String.Empty
    End Function

#End Region

#Region "Spooler and port"

    ''' <summary>
    ''' The status of the printer's spooler job titled with the method text; String.Empty when
    ''' there is none.
    ''' </summary>
    Private Function GetJobInfoUsingTitle(ByVal method As String, ByVal printerName As String) As String
        For Each job As JobInfo1 In ReadJobs(printerName)
            If job.Document = method Then Return If(String.IsNullOrEmpty(job.StatusText), CStr(job.Status), job.StatusText)
        Next
        Return String.Empty
    End Function

    ''' <summary>A legacy printer answers only while its queue holds no job.</summary>
    Private Function IsPrintQueueEmpty(ByVal query As PrinterQuery) As Boolean
        Return ReadJobs(query.PrinterName).Count = 0
    End Function

    ''' <summary>Byte-token requests get replies that may start with a byte-order mark.</summary>
    Private Sub GetBOMandApplyEncoding(ByVal query As PrinterQuery)
        query.Flags = query.Flags Or StripByteOrderMark
    End Sub

    ''' <summary>
    ''' Sends the request on the opened port; True when every byte went out within the timeout.
    ''' </summary>
    Private Function GetLastSpoolerJobInfoByPID(ByVal query As PrinterQuery) As Boolean
        Using port As New FileStream(New SafeFileHandle(query.PrinterHandle, False), FileAccess.ReadWrite, 1, True)
            Return port.WriteAsync(query.RequestBytes, 0, query.RequestBytes.Length).Wait(query.Timeout)
        End Using
    End Function

    ''' <summary>Reads the reply and keeps it as the printer's name=value entries.</summary>
    Private Function UpdateJobInfoDictionary(ByVal query As PrinterQuery) As Boolean
        If Not ReadReply(query) Then Return False
        Dim entries As New Dictionary(Of String, String)
        For Each entry In Config.Buffers.ParseEntries(System.Text.Encoding.GetEncoding(1252).GetString(query.ResponseBytes))
            entries(entry.Key) = entry.Value
        Next
        _printerConfigs(query.PrinterName) = entries
        Return True
    End Function

    ''' <summary>Reads a byte-token reply and keeps it as hex tokens under the printer.</summary>
    Private Function UpdateJobInfoDictionaryLP(ByVal query As PrinterQuery) As Boolean
        If Not ReadReply(query) Then Return False
        _printerConfigs(query.PrinterName) = New Dictionary(Of String, String) From {{"LP", BitConverter.ToString(query.ResponseBytes).Replace("-", " ")}}
        Return True
    End Function

    ''' <summary>
    ''' Reads from the port until it is silent for the timeout; Offset counts the bytes read.
    ''' </summary>
    Private Function ReadReply(ByVal query As PrinterQuery) As Boolean
        Dim reply As New List(Of Byte)(query.ResponseBytes)
        Using port As New FileStream(New SafeFileHandle(query.PrinterHandle, False), FileAccess.ReadWrite, 1, True)
            Dim chunk(4095) As Byte
            Do
                Dim read = port.ReadAsync(chunk, 0, chunk.Length)
                If Not read.Wait(query.Timeout) OrElse read.Result = 0 Then Exit Do
                reply.AddRange(chunk.Take(read.Result))
            Loop
        End Using
        If (query.Flags And StripByteOrderMark) <> 0 Then
            For Each mark As Byte() In New Byte()() {New Byte() {&HEF, &HBB, &HBF}, New Byte() {&HFF, &HFE}, New Byte() {&HFE, &HFF}}
                If reply.Take(mark.Length).SequenceEqual(mark) Then reply.RemoveRange(0, mark.Length) : Exit For
            Next
        End If
        query.ResponseBytes = reply.ToArray()
        query.Offset = reply.Count
        Return reply.Count > 0
    End Function

    Private Sub LogSpoolerErrorMessages()
        Dim code As Integer = Marshal.GetLastWin32Error()
        If code <> 0 Then _logger.Warn(New Win32Exception(code).Message)
    End Sub

    ''' <summary>The printer's spooler jobs (level 1); none when the printer cannot be opened.</summary>
    Private Function ReadJobs(ByVal printerName As String) As List(Of JobInfo1)
        Dim jobs As New List(Of JobInfo1)
        Dim handle As IntPtr
        Dim needed, returned As Integer
        If Not OpenPrinter(printerName, handle, 0) Then Return jobs
        Try
            EnumJobsA(handle, 0, 255, 1, 0, 0, needed, returned)
            If needed <= 0 Then Return jobs
            Dim buffer(needed - 1) As Byte
            If Not EnumJobsA(handle, 0, 255, 1, buffer(0), needed, needed, returned) Then Return jobs
            Dim pinned As GCHandle = GCHandle.Alloc(buffer, GCHandleType.Pinned)
            Try
                For i As Integer = 0 To returned - 1
                    jobs.Add(Marshal.PtrToStructure(Of JobInfo1)(pinned.AddrOfPinnedObject() + i * Marshal.SizeOf(GetType(JobInfo1))))
                Next
            Finally
                pinned.Free()
            End Try
        Finally
            ClosePrinter(handle)
        End Try
        Return jobs
    End Function

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Structure JobInfo1
        Public JobId As Integer
        Public PrinterName, MachineName, UserName, Document, DataType, StatusText As String
        Public Status, Priority, Position, TotalPages, PagesPrinted As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> Public Submitted As Short()
    End Structure

    <DllImport("winspool.drv", CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function OpenPrinter(ByVal printerName As String, ByRef handle As IntPtr, ByVal defaults As IntPtr) As Boolean
    End Function

    <DllImport("winspool.drv", SetLastError:=True)>
    Private Shared Function EnumJobsA(ByVal handle As IntPtr, ByVal firstJob As Integer, ByVal jobCount As Integer, ByVal level As Integer, ByRef jobs As Byte, ByVal size As Integer, ByRef needed As Integer, ByRef returned As Integer) As Boolean
    End Function

    <DllImport("winspool.drv", SetLastError:=True)>
    Private Shared Function ClosePrinter(ByVal handle As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function CreateFile(ByVal fileName As String, ByVal access As Integer, ByVal share As Integer, ByVal security As IntPtr, ByVal creation As Integer, ByVal flags As Integer, ByVal template As IntPtr) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function CancelIo(ByVal handle As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
    End Function

#End Region

End Class
