' Parses agent transmission XML into a LocalTransmission and declares the command, task and label
' enums, the option structures and the callback delegate signatures that AgentScanner uses.
' ParseTransmission deserializes a list of PrinterResponse records. It takes agent and host
' details from the first record only, and turns each record into one device-specific response.
' BuildRequestResponses supplies the numbered request list for each of those responses. The enums
' and delegates here only fix shared shapes; the code that dispatches on them is not in this file.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports DalmeBex.DCA.ScanEngine.Local

Partial Public Class AgentScanner
    Implements IDisposable

    Partial Private Class LocalTransmissionParser

        ''' <summary>
        ''' Any exception is passed on to the caller and no transmission is returned.
        ''' TransmissionObject is set only after every response parses, so one failure drops all
        ''' device responses.
        ''' </summary>
        Public Shared Function ParseTransmission(ByVal transmissionXml As String) As LocalTransmission
            ' The transmission is returned at the end, but its TransmissionObject is only assigned
            ' after the loop completes.
            Dim transmission As New LocalTransmission
            Dim responses As New LocalTransmission.DataResponses
            Try
                Dim textEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
                Dim printerResponses As New List(Of PrinterResponse)
                Dim serializer As New XmlSerializer(GetType(List(Of PrinterResponse)))
                ' The reader wraps the raw string directly, so the XML root must be the element
                ' that XmlSerializer expects for List(Of PrinterResponse).
                Dim reader As New XmlTextReader(New StringReader(transmissionXml))
                ' Clearing the resolver stops the reader from fetching external DTDs or entities
                ' while it deserializes.
                reader.XmlResolver = Nothing
                printerResponses = CType(serializer.Deserialize(reader), List(Of PrinterResponse))
                For Each printerResp As PrinterResponse In printerResponses
                    ' Only the first printer response fills in the agent and host details;
                    ' version, host info and WinID on later records are ignored.
                    If transmission.AgentHostInformation Is Nothing Then
                        ' New Version parses the AgentVersion string, for example "2.1.0" becomes
                        ' major 2, minor 1, build 0. A malformed string throws here and aborts the
                        ' whole parse.
                        transmission.AgentHostInformation = New LocalTransmission.AgentHostInfo(New Version(printerResp.AgentVersion), printerResp.HostSysInfo)
                        transmission.AgentHostInformation.WindowsID = printerResp.WinID
                    End If
                    Dim requestResponses As List(Of LocalTransmission.RequestResponse) = BuildRequestResponses(printerResp.RequestObject)
                    ' Only the printer key, handle and request list come from the record. The
                    ' other string slots are empty and the flag is False.
                    Dim deviceResponse As New LocalTransmission.DataResponses.DeviceSpecificResponse(printerResp.PrinterKey, String.Empty, String.Empty, printerResp.PrinterHandle, String.Empty, "", False, requestResponses)
                    responses.DeviceSpecificResponses.Add(deviceResponse)
                Next
                transmission.TransmissionObject = responses
            Catch ex As Exception
                Throw
            End Try
            Return transmission
        End Function

        ''' <summary>
        ''' Wraps each raw request string in a RequestResponse tagged with the Legacy protocol and
        ''' its zero-based position. On any exception it returns Nothing instead of a partial list.
        ''' </summary>
        Private Shared Function BuildRequestResponses(ByVal requests As List(Of String)) As List(Of LocalTransmission.RequestResponse)
            Try
                Dim index As Integer = 0
                Dim result As New List(Of LocalTransmission.RequestResponse)
                For Each request As String In requests
                    ' The index follows list order, so requests {"a","b","c"} become responses
                    ' numbered 0, 1 and 2.
                    Dim requestResponse As New LocalTransmission.RequestResponse(index, LocalTransmission.LocalCommunicationProtocol.Legacy, request)
                    result.Add(requestResponse)
                    index += 1
                Next
                Return result
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

#Region " Enums "

    ''' <summary>
    ''' The public command set is numbered 0 to 6.
    ''' </summary>
    Public Enum AgentCommands
        [Locate] = 0
        [Disable] = 1
        [Uninstall] = 2
        [Scan] = 3
        [GetConfigure] = 4
        [SetConfigure] = 5
        [GetLog] = 6
    End Enum

#End Region

#Region " Public Structures & Enums "

    ''' <summary>
    ''' Interleaves lookup steps (Hostname, OSInfo, Framework) with the commands and has no Disable
    ''' entry. The numbers therefore differ from AgentCommands: Scan is 3 there but 5 here, so
    ''' casting one enum to the other by value gives the wrong member.
    ''' </summary>
    Private Enum CurrentTask
        [Locate] = 0
        [Hostname] = 1
        [OSInfo] = 2
        [Framework] = 3
        [Uninstall] = 4
        [Scan] = 5
        [GetConfigure] = 6
        [SetConfigure] = 7
        [GetLog] = 8
    End Enum

    Private Enum JalrovikScanLabels
        ''' <summary>
        ''' Sits outside the range of the real label codes (5001 to 6500), so it cannot collide with
        ''' any of them.
        ''' </summary>
        INITIALIZER = -1
        DEVICEINFO_AUTOSLEEP = 5031
        DEVICEINFO_BASEDMODELNAME = 5004
        DEVICEINFO_BUZZER = 5029
        DEVICEINFO_DEFAULTINPUT = 5033
        DEVICEINFO_DEVICEASSETNUMBER = 5013
        DEVICEINFO_DEVICEDESTINATION = 5123
        DEVICEINFO_DEVICENAME = 5003
        DEVICEINFO_DUPLEX = 5009
        DEVICEINFO_DUPLEXMODE = 5028
        DEVICEINFO_ECOPRINT = 5022
        DEVICEINFO_FIRMWARE_ENGINE = 5015
        DEVICEINFO_FIRMWARE_SYSTEM = 5014
        DEVICEINFO_HARDDISK = 5011
        DEVICEINFO_HOSTNAME = 5021
        DEVICEINFO_INPUTMEDIATYPE = 5402
        DEVICEINFO_ISCOLOR = 5006
        DEVICEINFO_KIR = 5024
        DEVICEINFO_LCD = 5750
        DEVICEINFO_MACADDRESS = 5016
        DEVICEINFO_MANUFACTURER = 5041
        DEVICEINFO_MEMORY = 5010
        DEVICEINFO_PANELLANGUAGE = 5035
        DEVICEINFO_PPM = 5005
        DEVICEINFO_PUNCH = 5008
        DEVICEINFO_SERIALNUMBER = 5012
        DEVICEINFO_SLEEPTIMER = 5030
        DEVICEINFO_STAPLER = 5007
        DEVICEINFO_TRAYLEVEL_CAPACITIES = 5404
        DEVICEINFO_TRAYLEVEL_LEVELS = 5403
        DEVICEINFO_TRAYLEVEL_NAMES = 5400
        ERROR_ERRORSTATE = 5001
        METER_COPIERTOTAL = 5101
        METER_FAXTOTAL = 5103
        METER_LIFECOUNT = 5036
        METER_LIFECOUNTCOLOR_FULLCOLOR = 5039
        METER_LIFECOUNTCOLOR_MONOCOLOR = 5038
        METER_LIFECOUNTMONO = 5037
        METER_PAPERSIZE_NAMES = 6500
        METER_PAPERSIZE_VALUES = 5113
        METER_PRINTTOTAL = 5102
        METER_SCAN = 5105
        METER_SCAN_COPIER = 5106
        METER_SCAN_FAX = 5118
        METER_SCAN_OTHER = 5107
        SUPPLY_LEVELS = 5550
        SUPPLY_NAMES = 5551
    End Enum

    Public Delegate Sub ReportCallback(ByVal scanStruc As AgentInfo)
    ''' <summary>
    ''' Ties a task and a command to a single AgentInfo result, with a timeout and an AutoResetEvent
    ''' passed alongside for signalling.
    ''' </summary>
    Private Delegate Function CommandDispatcher(ByVal task As CurrentTask, ByVal commandType As AgentCommands, ByVal agentInfoIn As AgentInfo, ByVal options As RequestOptions, ByVal timeout As Integer, ByVal waitEvent As System.Threading.AutoResetEvent) As AgentInfo

    ''' <summary>
    ''' Groups per-request flags with an optional account. All fields default to False or Nothing
    ''' when the structure is not initialized.
    ''' </summary>
    Public Structure RequestOptions
        Dim ForceRefresh As Boolean
        Dim IncludeDetails As Boolean
        Dim SkipValidation As Boolean
        Dim Account As Credentials
        Public Structure Credentials
            Dim UserName As String
            Dim Password As String
            Dim Domain As String
        End Structure
    End Structure

    ''' <summary>
    ''' Bundles everything needed to run one command: the command and task, their options, the retry
    ''' and timeout settings, and the list that collects AgentInfo results.
    ''' </summary>
    Private Structure TargetKind
        Dim Command As AgentScanner.AgentCommands
        Dim Responses As List(Of AgentInfo)
        Dim Options As RequestOptions
        Dim RetryCount As Integer
        Dim TimeoutSeconds As Integer
        Dim Task As AgentScanner.CurrentTask
    End Structure

#End Region

    Public Delegate Sub ReadyHandler()
    Public Delegate Sub PrinterDataHandler(ByVal printerData As List(Of Dictionary(Of String, String)))
    Public Delegate Sub OsInfoHandler(ByVal IP As String, ByVal OSInfo As HostChecker.CheckResult)
    Public Delegate Sub AgentLogHandler(ByVal IP As String, ByVal logs As LocalTransmission.AgentLogInformation)
    Public Delegate Sub CompletedHandler()
    Public Delegate Sub HostNameHandler(ByVal IP As String, ByVal HostName As String)
    Public Delegate Sub ConfigurationHandler(ByVal IP As String, ByVal Configuration As LocalTransmission.AgentConfiguration)
    Public Delegate Sub ConfigurationSaveHandler(ByVal IP As String, ByVal Configuration As LocalTransmission.AgentConfiguration)
    Public Delegate Sub LocateHandler(ByVal sendResponse As AgentInfo)
    Public Delegate Sub ErrorHandler()
    Public Delegate Sub CancelHandler()
    Public Delegate Sub DisableHandler(ByVal IP As String, ByVal FrameworkInfo As NetFrameworkDetector.DetectionResult)

    ''' <summary>
    ''' Signatures for host probes. The argument order differs between them: the framework probe
    ''' takes credentials before the timeout, while the local scan takes the timeout first.
    ''' </summary>
    Private Delegate Function FrameworkInfoProvider(ByVal IP As String, ByVal user As String, ByVal pass As String, ByVal domain As String, ByVal timeout As Integer) As NetFrameworkDetector.DetectionResult
    Private Delegate Function LocalScanDelegate(ByVal IP As String, ByVal timeout As Integer, ByVal user As String, ByVal pass As String, ByVal domain As String) As HostChecker.CheckResult
    Private Delegate Function IpResolver(ByVal ip As String, ByVal timeout As Integer) As String

End Class
