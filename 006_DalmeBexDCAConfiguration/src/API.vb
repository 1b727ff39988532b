' Exposes the collector's stored configuration to setup and administration tools, and handles
' product activation and EULA acceptance. Every property reads from or writes into the settings
' instance fetched in the constructor. When the object was built with autoCommit, each setter
' calls Save straight away; otherwise changes stay in memory until the caller calls Save. Save
' commits only while the held EULA hash equals the hash of the current EULA text, so an accepted
' EULA, either stored earlier or set through AcceptEula, must come first. After a successful
' commit Save asks the running service to reload its settings.
Imports System.Web.Services.Protocols
Imports System.ServiceProcess
Imports DalmeBex.Common.Communication.WebService
Imports DalmeBex.Common.Communication.Activation.WebService
Imports DalmeBex.DCA.Helpers.Encryption
Imports DalmeBex.DCA.Helpers

''' <summary>
''' One instance wraps the settings singleton. Any number of instances may exist, but they all read
''' and write the same settings object returned by DCASettings.GetInstance.
''' </summary>
Public Class API

    ''' <summary>
    ''' UpdateReleaseType passes this value straight to the settings' ReleaseType, with no
    ''' conversion in this class.
    ''' </summary>
    Enum ReleaseType
        Stable = 10
        Beta = 20
        Alpha = 30
    End Enum
    ''' <summary>
    ''' Profiles store this as text ("Minutes", "Hours" or "Days"). The FocusScanUnit property
    ''' converts in both directions.
    ''' </summary>
    Enum FocusScanUnitType
        Minutes = 0
        Hours = 1
        Days = 2
    End Enum
    Enum ProxyCredential
        Kerberos = 0
        Basic = 1
        Digest = 2
        Negotiate = 3
        NTLM = 4
    End Enum
    Enum ProxyAuth
        NoAuthentication = 0
        WindowsAuthentication = 1
        CustomAuthentication = 2
    End Enum
    Enum ProxyType
        None = 0
        DefaultProxy = 1
        CustomProxy = 2
    End Enum

    ''' <summary>
    ''' Activate only ever produces NotActivated or Activated. This class never returns Skipped.
    ''' </summary>
    Enum ActivationState
        NotActivated = 0
        Activated = 1
        Skipped = 2
    End Enum

    ''' <summary>
    ''' Activate returns this. It sets both fields on every path, and Message is user-facing text
    ''' that explains the State.
    ''' </summary>
    Structure ActivationResult
        Dim State As ActivationState
        Dim Message As String
    End Structure

    ''' <summary>
    ''' Shared settings object. Property setters change it in memory, and only Save writes it out
    ''' through DCASettings.Commit.
    ''' </summary>
    Private _settings As DCASettings
    ''' <summary>
    ''' Fixed at construction. When True, every setter, AddProfile, DeleteProfile, a successful
    ''' Activate and AcceptEula all end by calling Save.
    ''' </summary>
    Private _autoCommit As Boolean = False
    ''' <summary>
    ''' The EULA hash this object treats as accepted. Save compares it with a fresh hash of GetEula,
    ''' so a stale or unaccepted hash makes every save throw.
    ''' </summary>
    Private _eulaHash As String = ""

    Dim Log As New Logger("DalmeBex.DCA.Configuration.API", "_Default")

    ''' <summary>
    ''' With autoCommit True, any setter can throw the ArgumentException from Save if the EULA has
    ''' not been accepted. Callers that set properties before accepting the EULA should pass False.
    ''' </summary>
    Public Sub New(ByVal autoCommit As Boolean)
        _autoCommit = autoCommit

        _settings = DCASettings.GetInstance()
        ' Settings are loaded before the accepted hash is copied out of them below, so the hash
        ' reflects what was just read.
        _settings.ReadSettings("")


        ' Seeding from the stored hash lets Save work without another AcceptEula call, as long as
        ' the EULA text still hashes to the same value.
        _eulaHash = _settings.MD5Eula
    End Sub

    ReadOnly Property InstanceID() As String
        Get
            ' A new DCAInstance is created on every read, so the value is not cached by this
            ' class.
            Return (New DCAInstance).ID
        End Get
    End Property

    'generic DCA properties
    Property LogFileLifetime() As Integer
        Get
            Return _settings.LogFileLifetime
        End Get
        Set(ByVal Value As Integer)
            _settings.LogFileLifetime = Value.ToString
            ' Same pattern in every setter below: write to the shared settings, then persist at
            ' once only in autoCommit mode. Save's exceptions pass through to the caller of the
            ' setter.
            If _autoCommit Then Save()
        End Set
    End Property
    Property ArchiveLifetime() As Integer
        Get
            Return _settings.ArchiveLifetime
        End Get
        Set(ByVal value As Integer)
            _settings.ArchiveLifetime = value
            If _autoCommit Then Save()
        End Set
    End Property

    Property DCAReadOnly() As Boolean
        Get
            Return _settings.DCAReadOnly
        End Get
        Set(ByVal value As Boolean)
            _settings.DCAReadOnly = value
            If _autoCommit Then Save()
        End Set
    End Property

    Property ReadonlyPass() As String
        Get
            Return _settings.ReadonlyPass
        End Get
        Set(ByVal value As String)
            _settings.ReadonlyPass = value
            If _autoCommit Then Save()
        End Set
    End Property

    'generic connectivity properties
    Property ProxyCredentialType() As ProxyCredential
        Get
            Return _settings.ProxyCredentialType
        End Get
        Set(ByVal value As ProxyCredential)
            _settings.ProxyCredentialType = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property ProxyAuthenticationType() As ProxyAuth
        Get
            Return _settings.ProxyAuthenticationType
        End Get
        Set(ByVal value As ProxyAuth)
            _settings.ProxyAuthenticationType = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property ProxyServerType() As ProxyType
        Get
            Return _settings.ProxyServerType
        End Get
        Set(ByVal value As ProxyType)
            _settings.ProxyServerType = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property ProxyServer() As String
        Get
            Return _settings.ProxyServer
        End Get
        Set(ByVal value As String)
            _settings.ProxyServer = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property ProxyDomain() As String
        Get
            Return _settings.ProxyDomain
        End Get
        Set(ByVal value As String)
            _settings.ProxyDomain = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property ProxyPort() As String
        Get
            Return _settings.ProxyPort
        End Get
        Set(ByVal value As String)
            _settings.ProxyPort = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property ProxyUser() As String
        Get
            Return _settings.ProxyUser
        End Get
        Set(ByVal value As String)
            _settings.ProxyUser = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property ProxyPassword() As String
        Get
            Return _settings.ProxyPassword
        End Get
        Set(ByVal value As String)
            _settings.ProxyPassword = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property EnableSemaphore() As Boolean
        Get
            Return _settings.EnableSemaphore
        End Get
        Set(ByVal value As Boolean)
            _settings.EnableSemaphore = value
            If _autoCommit Then Save()
        End Set
    End Property

    ''' <summary>
    ''' Exposes the settings' ReleaseType under a different name. The setter appears before the
    ''' getter, which has no effect on behaviour.
    ''' </summary>
    Property UpdateReleaseType() As ReleaseType
        Set(ByVal value As ReleaseType)
            _settings.ReleaseType = value
            If _autoCommit Then Save()
        End Set
        Get
            Return _settings.ReleaseType
        End Get
    End Property


    ''' <summary>
    ''' Save also reads this flag after committing. It notifies the running service only when this
    ''' is True.
    ''' </summary>
    Property StartMessageServer() As Boolean
        Get
            Return _settings.StartMessageServer
        End Get
        Set(ByVal value As Boolean)
            _settings.StartMessageServer = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property WebServiceTimeout() As Integer
        Get
            Return _settings.WebServiceTimeout
        End Get
        Set(ByVal value As Integer)
            _settings.WebServiceTimeout = value
            If _autoCommit Then Save()
        End Set
    End Property

    Property WebServiceDiscoveryTimeout() As Integer
        Get
            Return _settings.WebServiceDiscoveryTimeout
        End Get
        Set(ByVal value As Integer)
            _settings.WebServiceDiscoveryTimeout = value
            If _autoCommit Then Save()
        End Set
    End Property

    Property WebServiceURL() As String
        Get
            Return _settings.WebServiceURL
        End Get
        Set(ByVal value As String)
            _settings.WebServiceURL = value
            If _autoCommit Then Save()
        End Set
    End Property

    ''' <summary>
    ''' Read-only here. It changes only when Activate succeeds, which sets the settings' own
    ''' activation state.
    ''' </summary>
    ReadOnly Property DCAActivationState() As ActivationState
        Get
            Return _settings.DCAActivationState
        End Get
    End Property

    Property SNMPTrap() As Boolean
        Get
            Return _settings.SNMPTrap
        End Get
        Set(ByVal value As Boolean)
            _settings.SNMPTrap = value
            If _autoCommit Then Save()
        End Set
    End Property
    'profile specific properties
    Default Property CommunityStrings(ByVal profile As String) As List(Of String)
        Get
            ' Returns a new list built from the stored array. Adding to or removing from the
            ' returned list does not change the profile; assign a list through the setter instead.
            Return New List(Of String)(_settings.Profiles(profile).CommunityStrings)
        End Get
        Set(ByVal value As List(Of String))
            ' Stores an array snapshot of the list, so later edits to the list passed in are not
            ' seen by the settings.
            _settings.Profiles(profile).CommunityStrings = value.ToArray
            If _autoCommit Then Save()
        End Set
    End Property
    Property EnableFocusScan(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).EnableFocusScan
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).EnableFocusScan = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property FocusScanUnit(ByVal profile As String) As FocusScanUnitType
        Get
            ' The comparison ignores case because the stored text is upper-cased first; for
            ' example, stored "hours" becomes "HOURS" and yields Hours. Any unrecognised text,
            ' including empty, reads as Minutes.
            Select Case _settings.Profiles(profile).FocusScanUnit.ToUpper
                Case "DAYS"
                    Return FocusScanUnitType.Days
                Case "HOURS"
                    Return FocusScanUnitType.Hours
                Case "MINUTES"
                    Return FocusScanUnitType.Minutes
                Case Else
                    Return FocusScanUnitType.Minutes
            End Select
        End Get
        Set(ByVal value As FocusScanUnitType)
            ' A value outside the three members leaves unit empty. The getter then reads that back
            ' as Minutes.
            Dim unit As String = ""
            Select Case value
                Case FocusScanUnitType.Minutes
                    unit = "Minutes"
                Case FocusScanUnitType.Hours
                    unit = "Hours"
                Case FocusScanUnitType.Days
                    unit = "Days"
            End Select
            _settings.Profiles(profile).FocusScanUnit = unit
            If _autoCommit Then Save()
        End Set
    End Property
    Property MaskIPs(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).MaskIPs
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).MaskIPs = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property MaskPhoneNumber(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).MaskPhoneNumber
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).MaskPhoneNumber = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property MaskHostPrivateInfo(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).MaskHostPrivateInfo
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).MaskHostPrivateInfo = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property RapidScanEnabled(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).RapidScanEnabled
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).RapidScanEnabled = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property SNMPRetries(ByVal profile As String) As Integer
        Get
            Return _settings.Profiles(profile).SNMPRetries
        End Get
        Set(ByVal value As Integer)
            _settings.Profiles(profile).SNMPRetries = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property LocalAgentTimeout(ByVal profile As String) As Integer
        Get
            Return _settings.Profiles(profile).LocalAgentTimeout
        End Get
        Set(ByVal value As Integer)
            _settings.Profiles(profile).LocalAgentTimeout = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property SNMPTimeout(ByVal profile As String) As Integer
        Get
            Return _settings.Profiles(profile).SNMPTimeout
        End Get
        Set(ByVal value As Integer)
            _settings.Profiles(profile).SNMPTimeout = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property FocusScanInterval(ByVal profile As String) As Integer
        Get
            Return _settings.Profiles(profile).FocusScanInterval
        End Get
        Set(ByVal value As Integer)
            _settings.Profiles(profile).FocusScanInterval = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property ScanInterval(ByVal profile As String) As Integer
        Get
            Return _settings.Profiles(profile).ScanInterval
        End Get
        Set(ByVal value As Integer)
            _settings.Profiles(profile).ScanInterval = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property MainIPList(ByVal profile As String) As List(Of String)
        Get
            Return _settings.Profiles(profile).MainIPList
        End Get
        Set(ByVal value As List(Of String))
            _settings.Profiles(profile).MainIPList = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property Broadcast(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).Broadcast
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).Broadcast = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property PerformNetworkScan(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).PerformNetworkScan
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).PerformNetworkScan = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property PerformLocalScan(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).PerformLocalScan
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).PerformLocalScan = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property LocalUser(ByVal profile As String) As String
        Get
            Return _settings.Profiles(profile).LocalUser
        End Get
        Set(ByVal value As String)
            _settings.Profiles(profile).LocalUser = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property LocalDomain(ByVal profile As String) As String
        Get
            Return _settings.Profiles(profile).LocalDomain
        End Get
        Set(ByVal value As String)
            _settings.Profiles(profile).LocalDomain = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property LocalPass(ByVal profile As String) As String
        Get
            Return _settings.Profiles(profile).LocalPass
        End Get
        Set(ByVal value As String)
            _settings.Profiles(profile).LocalPass = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property LocalCycle(ByVal profile As String) As String
        Get
            Return _settings.Profiles(profile).LocalCycle
        End Get
        Set(ByVal value As String)
            _settings.Profiles(profile).LocalCycle = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property LocalStartDate(ByVal profile As String) As DateTime
        Get
            Dim tempDateTime As DateTime
            ' The TryParse result is ignored. If the stored text cannot be parsed, tempDateTime
            ' keeps DateTime.MinValue, so a missing or malformed start date reads as
            ' DateTime.MinValue rather than throwing.
            DateTime.TryParse(_settings.Profiles(profile).LocalStartDate, tempDateTime)
            Return tempDateTime
        End Get
        Set(ByVal value As DateTime)
            ' The DateTime is converted implicitly for storage, and the getter turns it back into
            ' a date with DateTime.TryParse.
            _settings.Profiles(profile).LocalStartDate = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property PerformLocalPush(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).PerformLocalPush
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).PerformLocalPush = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property MaxThreads(ByVal profile As String) As Integer
        Get
            Return _settings.Profiles(profile).MaxThreads
        End Get
        Set(ByVal value As Integer)
            _settings.Profiles(profile).MaxThreads = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property WebPageTimeout(ByVal profile As String) As Integer
        Get
            Return _settings.Profiles(profile).WebPageTimeout
        End Get
        Set(ByVal value As Integer)
            _settings.Profiles(profile).WebPageTimeout = value
            If _autoCommit Then Save()
        End Set
    End Property
    Property EnablePJL(ByVal profile As String) As Boolean
        Get
            Return _settings.Profiles(profile).EnablePJL
        End Get
        Set(ByVal value As Boolean)
            _settings.Profiles(profile).EnablePJL = value
            If _autoCommit Then Save()
        End Set
    End Property
    ReadOnly Property ProfileNameList() As List(Of String)
        Get
            ' Read from DCASettings directly rather than from this object's instance, so it shows
            ' the profile names as DCASettings currently holds them.
            Return DCASettings.ProfileNameList
        End Get
    End Property
    ''' <summary>
    ''' The name check uses List.Contains, which matches exact strings with case. "Default" and
    ''' "default" are therefore treated as different names.
    ''' </summary>
    Public Sub AddProfile(ByVal profileName As String)
        If ProfileNameList.Contains(profileName) Then
            Throw New DuplicateNameException(String.Format("That profile already exists {0}", profileName))
        End If
        DCASettings.AddProfile(profileName)
        If _autoCommit Then Save()
    End Sub
    Public Sub DeleteProfile(ByVal profileName As String)
        ' Checked before existence, so an attempt to delete "Default" always ends with
        ' NotSupportedException, never ArgumentException.
        If profileName = "Default" Then Throw New NotSupportedException("Cannot delete Default profile")
        If ProfileNameList.Contains(profileName) = False Then
            Throw New ArgumentException(String.Format("That profile does not exist {0}", profileName))
        End If
        DCASettings.DeleteProfile(profileName)
        If _autoCommit Then Save()
    End Sub

    ''' <summary>
    ''' Sends the PIN and this installation's InstanceID to the activation web service. It turns the
    ''' service's result code into a State and a message, and on success stores the returned shared
    ''' secret as the settings' encryption key.
    ''' </summary>
    Public Function Activate(ByVal PIN As String) As ActivationResult
        ' The PIN is replaced by the cipher helper's output before any other use, so only that
        ' transformed value is sent to the service.
        PIN = Cipher.GetInstance().EDK(PIN, 8)
        Dim result As New ActivationResult
        result.State = ActivationState.NotActivated
        result.Message = ""

        Dim activationResults As ActivationResponse = Nothing
        ' The reachability check uses a fixed timeout argument of 20000, not the configured
        ' WebServiceTimeout. The activation call below does use the configured value.
        Dim communication As New CheckWebServiceConnectivity(_settings.WebServiceURL, 20000, DCASettings.GetInstance.ProxySettings)

        ' When no server answers, no activation request is sent at all and the connection-failure
        ' message is returned.
        If communication.CheckServer Then
            ' The server list found by the connectivity check is handed to the activation helper,
            ' so the request goes to the servers that just answered.
            activationResults = (New ActivationWebServiceProxyHelper(New DCAActivation.DCAActivation, communication.ActivationServerList, _settings.WebServiceTimeout, _settings.ProxySettings)).Activate(PIN, InstanceID)

            ' Each known result code gets its own message, and Case Else covers any code not
            ' listed. Because of that, Message is never left empty once a response has been
            ' handled.
            Select Case activationResults.Result
                Case WebServiceResultCodeEnum.Success
                    result.Message = "Success"
                Case WebServiceResultCodeEnum.AlreadyActivated
                    result.Message = "Activation failed: This PIN has been used to activate another Printer DCA."
                Case WebServiceResultCodeEnum.ExpiredPIN
                    result.Message = "Activation failed: the PIN entered has expired. Obtain a different PIN and try again."
                Case WebServiceResultCodeEnum.NotYetActivated
                    result.Message = "Activation failed: the Printer DCA has not been activated yet."
                Case WebServiceResultCodeEnum.ProgrammaticError
                    result.Message = "Activation failed: An error has occurred on the PFE server."
                Case WebServiceResultCodeEnum.WrongPIN
                    result.Message = "Activation failed: The PIN is not in the correct format. Check the PIN code and try again."
                Case WebServiceResultCodeEnum.UnDefinedPIN
                    result.Message = "Activation failed: The PIN you entered does not exist on the PFE server. Check the PIN code and try again."
                Case Else
                    result.Message = "Activation failed: An undefined error has occurred during activation, please try again. Obtaining a new PIN may solve this issue."
            End Select

            ' Only Success changes state. Every other code, including AlreadyActivated, leaves the
            ' stored activation state as it was.
            If activationResults.Result = WebServiceResultCodeEnum.Success Then
                result.State = ActivationState.Activated
                ' Two different enums are involved: the settings' own ActivationState is stored,
                ' while the result uses this class's ActivationState.
                _settings.DCAActivationState = DCASettings.ActivationState.Activated
                ' Without autoCommit, the activated state and the key stay in memory until the
                ' caller calls Save. Save also requires an accepted EULA.
                _settings.EncryptionKey = activationResults.SharedSecret
                If _autoCommit Then
                    Save()
                End If
            Else
                result.State = ActivationState.NotActivated
            End If

        Else
            result.State = ActivationState.NotActivated
            result.Message = "Activation failed: could not connect to your PFE server with the information you provided. If necessary you may configure proxy settings for connecting to your server."
        End If
        Return result
    End Function

    ''' <summary>
    ''' The caller must pass the hash of the current EULA text, for example
    ''' GenerateEulaMD5(GetEula()). A mismatch throws, and neither the held hash nor the stored hash
    ''' changes.
    ''' </summary>
    Public Sub AcceptEula(ByVal MD5Hash As String)
        If MD5Hash = Helpers.StringFunctions.GetInstance.MD5(GetEula) Then
            _eulaHash = MD5Hash
            ' The accepted hash is written to the settings, so a later instance built by the
            ' constructor starts with it already accepted.
            _settings.MD5Eula = _eulaHash
            If _autoCommit Then Save()
        Else
            Throw New ArgumentException("Invalid MD5 Hash.")
        End If
    End Sub

    Function GetEula() As String
        ' Both AcceptEula and Save hash this text, so any change to it invalidates previously
        ' accepted hashes.
        Return Copyright.GetEulaText
    End Function

    ''' <summary>
    ''' Returns True when the commit succeeds and False when DCASettings.Commit reports failure.
    ''' Throws ArgumentException when the EULA hash does not match.
    ''' </summary>
    Function Save() As Boolean
        If _eulaHash = Helpers.StringFunctions.GetInstance.MD5(GetEula) Then
            If DCASettings.Commit Then
                If _settings.StartMessageServer Then
                    ' A stopped service is not contacted. Only a service reported as Running is
                    ' asked to reload.
                    If WindowHelper.ServiceHelper.GetServiceStatus(WindowHelper.PrinterNames.ServiceDisplayName) = ServiceControllerStatus.Running Then
                        Try
                            ' Gets a remoting proxy over the IPC channel and calls GetSettings so
                            ' the running service reloads what was just committed.
                            Dim remote As IPFRemote.IPFRemote = CType(Activator.GetObject(GetType(IPFRemote.IPFRemote), "ipc://dcaserver/remote"), IPFRemote.IPFRemote)
                            remote.GetSettings()
                        Catch ex As Exception
                            Log.LogError("Unable to notify DCA service of settings change. This is likely caused by differing versions of binary files.")
                            ' This exception is raised after Commit has already succeeded. A
                            ' caller that catches it should assume the settings were saved even
                            ' though the service was not notified.
                            Throw New Exception("Unable to notify DCA service of settings change. This is likely caused by differing versions of binary files.")
                        End Try

                    End If
                End If
                Return True
            Else
                Return False
            End If
        Else
            Throw New ArgumentException("Invalid MD5 Hash.")
        End If
    End Function

    ''' <summary>
    ''' Uses the same hash function as AcceptEula and Save, so hashing the text from GetEula here
    ''' yields exactly the value AcceptEula will accept.
    ''' </summary>
    Public Function GenerateEulaMD5(ByVal eula As String) As String
        Return Helpers.StringFunctions.GetInstance.MD5(eula)
    End Function


End Class
