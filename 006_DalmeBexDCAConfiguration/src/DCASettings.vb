Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports Utilities

Namespace Global.DalmeBex.DCA

    ''' <summary>
    ''' The agent's settings, one instance for the whole program. DCAService.ini holds this
    ''' machine's own state (activation, key, EULA hash, instance ID); PrinterDCA.pfc beside it
    ''' holds the configuration as XML: one element per setting, the profiles under Profiles.
    ''' </summary>
    Public Class DCASettings

        Public Enum ActivationState
            NotActivated = 0
            Activated = 1
            Skipped = 2
            Failed = 3
            PendingUser = 4
            Deactivated = 5
            Unactivated = 6
            Activated_Once = 7
        End Enum

        Public Const ConfigFileName As String = "PrinterDCA.pfc"
        Private Shared ReadOnly IniKeys As String() = {"DCAActivationState", "EncryptionKey", "MD5Eula", "InstanceID"}

        Private Shared _instance As DCASettings
        Private Shared _iniPath As String = ""
        Private Shared _saved As String = ""

        Public Shared Property CurrentProfile As String = "Default"
        Public Shared Property DeferScanRanges As Boolean = False

        Private _profiles As New Dictionary(Of String, Profile)

        Public Sub New()
            _profiles.Add("Default", New Profile("Default"))
        End Sub

#Region "Settings"
        Public Property WebServiceURL As String = ""
        Public Property WebServiceTimeout As Integer = 30000
        Public Property WebServiceDiscoveryTimeout As Integer = 20
        Public Property ProxyServerType As ProxyHelper.ProxyType = ProxyHelper.ProxyType.None
        Public Property ProxyServer As String = ""
        Public Property ProxyPort As String = ""
        Public Property ProxyAuthenticationType As ProxyHelper.ProxyAuth = ProxyHelper.ProxyAuth.NoAuthentication
        Public Property ProxyCredentialType As ProxyHelper.ProxyCredential = ProxyHelper.ProxyCredential.Kerberos
        Public Property ProxyDomain As String = ""
        Public Property ProxyUser As String = ""
        Public Property ProxyPassword As String = ""
        Public Property EnableSemaphore As Boolean = True
        Public Property ReleaseType As Configuration.API.ReleaseType = Configuration.API.ReleaseType.Stable
        Public Property StartMessageServer As Boolean = True
        Public Property SNMPTrap As Boolean = False
        Public Property LogFileLifetime As Integer = 30
        Public Property ArchiveLifetime As Integer = 30
        Public Property DCAReadOnly As Boolean = False
        Public Property ReadonlyPass As String = ""
        Public Property DiscoveredEndpoints As New List(Of String)

        ' Kept in DCAService.ini (IniKeys)
        Public Property DCAActivationState As ActivationState = ActivationState.NotActivated
        Public Property EncryptionKey As String = ""
        Public Property MD5Eula As String = ""
        Public Property InstanceID As String = ""

        Public ReadOnly Property Profiles As Dictionary(Of String, Profile)
            Get
                Return _profiles
            End Get
        End Property

        Public ReadOnly Property ServerURL As String
            Get
                Return WebServiceURL
            End Get
        End Property

        Public Function ProxySettings() As ProxyHelper.ProxySettings
            Return New ProxyHelper.ProxySettings(ProxyUser, ProxyPassword, ProxyCredentialType, ProxyDomain, ProxyServerType, ProxyServer, CInt(Val(ProxyPort)), ProxyAuthenticationType)
        End Function

        Public Function GetDefaultProfile() As Profile
            If _profiles.ContainsKey("Default") Then Return _profiles("Default")
            Return Nothing
        End Function

        ''' <summary>Recommended largest number of scan threads for this machine's memory.</summary>
        Public Shared ReadOnly Property MemorySignature As Integer
            Get
                Try
                    Dim mb As Long = CLng(New Microsoft.VisualBasic.Devices.ComputerInfo().TotalPhysicalMemory \ 1048576UL)
                    Return CInt(Math.Max(20, Math.Min(512, mb \ 16)))
                Catch
                    Return 20
                End Try
            End Get
        End Property
#End Region

#Region "Instance and profiles"
        Public Shared Function GetInstance() As DCASettings
            If _instance Is Nothing Then _instance = New DCASettings
            Return _instance
        End Function

        Public Shared Function ProfileNameList() As List(Of String)
            Return New List(Of String)(GetInstance().Profiles.Keys)
        End Function

        Public Shared Sub AddProfile(ByVal profileName As String)
            GetInstance().Profiles(profileName) = New Profile(profileName)
        End Sub

        Public Shared Sub DeleteProfile(ByVal profileName As String)
            GetInstance().Profiles.Remove(profileName)
        End Sub

        Public Shared Sub LoadProfile(ByVal profileName As String)
            If GetInstance().Profiles.ContainsKey(profileName) Then CurrentProfile = profileName
        End Sub

        ''' <summary>Puts every setting back to its default, in the instance the program holds.</summary>
        Public Shared Sub ClearSettings()
            GetInstance().Reset()
            CurrentProfile = "Default"
        End Sub

        Private Sub Reset()
            Dim blank As New DCASettings
            For Each p As PropertyInfo In SettingProperties(GetType(DCASettings))
                p.SetValue(Me, p.GetValue(blank, Nothing), Nothing)
            Next
            _profiles = blank._profiles
        End Sub
#End Region

#Region "Files"
        Private Shared ReadOnly Property IniPath As String
            Get
                Return If(_iniPath = "", AppPaths.GetDataDirectory() & "\DCAService.ini", _iniPath).Replace("\"c, Path.DirectorySeparatorChar)
            End Get
        End Property

        Private Shared ReadOnly Property ConfigPath As String
            Get
                Return Path.Combine(Path.GetDirectoryName(IniPath), ConfigFileName)
            End Get
        End Property

        ''' <summary>
        ''' Reads DCAService.ini (the data directory's when the path is empty) and the
        ''' PrinterDCA.pfc beside it; settings absent from both keep their defaults.
        ''' </summary>
        Public Sub ReadSettings(ByVal iniFile As String)
            If Not String.IsNullOrEmpty(iniFile) Then _iniPath = iniFile
            Reset()
            If File.Exists(IniPath) Then
                For Each line As String In File.ReadAllLines(IniPath)
                    Dim eq As Integer = line.IndexOf("="c)
                    If eq > 0 AndAlso Array.IndexOf(IniKeys, line.Substring(0, eq).Trim) >= 0 Then
                        SetText(Me, GetType(DCASettings).GetProperty(line.Substring(0, eq).Trim), line.Substring(eq + 1).Trim)
                    End If
                Next
            End If
            If File.Exists(ConfigPath) Then ApplyXml(XDocument.Load(ConfigPath).Root)
            If InstanceID = "" Then InstanceID = Guid.NewGuid().ToString()
            If Not _profiles.ContainsKey(CurrentProfile) Then CurrentProfile = "Default"
            _saved = Snapshot()
        End Sub

        ''' <summary>Writes the ini and the pfc; False when either can't be written.</summary>
        Public Shared Function Commit() As Boolean
            Dim inst As DCASettings = GetInstance()
            Try
                Directory.CreateDirectory(Path.GetDirectoryName(ConfigPath))
                File.WriteAllText(IniPath, inst.IniText())
                Dim doc As XDocument = If(File.Exists(ConfigPath), XDocument.Load(ConfigPath), New XDocument(New XElement("DCASettings")))
                inst.WriteXml(doc.Root)
                doc.Save(ConfigPath)
                _saved = inst.Snapshot()
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>True when the settings in memory differ from those last read or committed.</summary>
        Public Shared Function ChangesMade() As Boolean
            Return GetInstance().Snapshot() <> _saved
        End Function

        ''' <summary>Reads one value of the pfc as stored on disk: a general one, or a profile's.</summary>
        Public Shared Function ReadSingleXMLValue(ByVal key As String, Optional ByVal profile As String = "") As String
            If Not File.Exists(ConfigPath) Then Return ""
            Dim el As XElement = SettingsElement(XDocument.Load(ConfigPath).Root, profile, False)
            If el Is Nothing OrElse el.Element(key) Is Nothing Then Return ""
            Return el.Element(key).Value
        End Function

        ''' <summary>Writes one value into the pfc on disk and into the settings in memory.</summary>
        Public Shared Sub WriteSingleXMLValue(ByVal key As String, ByVal value As String, ByVal profile As String)
            Dim doc As XDocument = If(File.Exists(ConfigPath), XDocument.Load(ConfigPath), New XDocument(New XElement("DCASettings")))
            SettingsElement(doc.Root, profile, True).SetElementValue(key, value)
            Directory.CreateDirectory(Path.GetDirectoryName(ConfigPath))
            doc.Save(ConfigPath)
            Dim target As Object = GetInstance()
            If Not String.IsNullOrEmpty(profile) Then
                If Not GetInstance().Profiles.ContainsKey(profile) Then GetInstance().Profiles(profile) = New Profile(profile)
                target = GetInstance().Profiles(profile)
            End If
            Dim p As PropertyInfo = target.GetType().GetProperty(key)
            If p IsNot Nothing AndAlso p.CanWrite Then SetText(target, p, value)
        End Sub

        ''' <summary>Asks the running service to take up the committed settings.</summary>
        Public Shared Sub RestartService()
            Try
                Dim remote As IPFRemote.IPFRemote = CType(Activator.GetObject(GetType(IPFRemote.IPFRemote), "ipc://dcaserver/remote"), IPFRemote.IPFRemote)
                remote.GetSettings()
            Catch
            End Try
        End Sub
#End Region

#Region "Remote configuration"
        ''' <summary>The configuration (the pfc's XML), encrypted with the encryption key.</summary>
        Public Function GetEncryptedConfig() As String
            Dim root As New XElement("DCASettings")
            WriteXml(root)
            Using alg As TripleDES = ConfigCipher()
                Dim data As Byte() = Encoding.UTF8.GetBytes(root.ToString())
                Return Convert.ToBase64String(alg.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        Public Function DecryptConfigString(ByVal encrypted As String) As String
            Using alg As TripleDES = ConfigCipher()
                Dim data As Byte() = Convert.FromBase64String(encrypted)
                Return Encoding.UTF8.GetString(alg.CreateDecryptor().TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        ''' <summary>Takes up a configuration made by GetEncryptedConfig; False when it can't be read.</summary>
        Public Function ImportEncryptedConfig(ByVal encrypted As String) As Boolean
            Try
                ApplyXml(XElement.Parse(DecryptConfigString(encrypted)))
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Function ConfigCipher() As TripleDES
            Dim alg As TripleDES = TripleDES.Create()
            Using md5 As MD5 = MD5.Create()
                alg.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(EncryptionKey))
            End Using
            alg.IV = New Byte(7) {}
            Return alg
        End Function
#End Region

#Region "Serialization"
        Private Shared Function SettingProperties(ByVal t As Type) As IEnumerable(Of PropertyInfo)
            Return t.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso p.Name <> "Name")
        End Function

        Private Shared Function SettingsElement(ByVal root As XElement, ByVal profile As String, ByVal create As Boolean) As XElement
            If String.IsNullOrEmpty(profile) Then Return root
            If root.Element("Profiles") Is Nothing Then
                If Not create Then Return Nothing
                root.Add(New XElement("Profiles"))
            End If
            Dim el As XElement = root.Element("Profiles").Elements("Profile").FirstOrDefault(Function(x) CStr(x.Attribute("Name")) = profile)
            If el Is Nothing AndAlso create Then
                el = New XElement("Profile", New XAttribute("Name", profile))
                root.Element("Profiles").Add(el)
            End If
            Return el
        End Function

        Private Shared Sub SetText(ByVal target As Object, ByVal p As PropertyInfo, ByVal text As String)
            If p Is Nothing Then Return
            Try
                Dim t As Type = p.PropertyType
                If t.IsEnum Then
                    p.SetValue(target, [Enum].Parse(t, text, True), Nothing)
                ElseIf t Is GetType(Boolean) Then
                    p.SetValue(target, CBool(text), Nothing)
                ElseIf t Is GetType(Integer) Then
                    p.SetValue(target, CInt(text), Nothing)
                ElseIf t Is GetType(String) Then
                    p.SetValue(target, text, Nothing)
                End If
            Catch
                ' A value that doesn't fit its setting leaves the setting as it was.
            End Try
        End Sub

        Private Shared Sub ReadElements(ByVal target As Object, ByVal el As XElement)
            For Each p As PropertyInfo In SettingProperties(target.GetType())
                If Array.IndexOf(IniKeys, p.Name) >= 0 OrElse el.Element(p.Name) Is Nothing Then Continue For
                Dim items As String() = el.Element(p.Name).Elements("Item").Select(Function(x) x.Value).ToArray()
                If p.PropertyType Is GetType(String()) Then
                    p.SetValue(target, items, Nothing)
                ElseIf p.PropertyType Is GetType(List(Of String)) Then
                    p.SetValue(target, New List(Of String)(items), Nothing)
                Else
                    SetText(target, p, el.Element(p.Name).Value)
                End If
            Next
        End Sub

        Private Shared Sub WriteElements(ByVal source As Object, ByVal el As XElement)
            For Each p As PropertyInfo In SettingProperties(source.GetType())
                If Array.IndexOf(IniKeys, p.Name) >= 0 Then Continue For
                Dim value As Object = p.GetValue(source, Nothing)
                If TypeOf value Is IEnumerable(Of String) Then
                    el.SetElementValue(p.Name, Nothing)
                    el.Add(New XElement(p.Name, CType(value, IEnumerable(Of String)).Select(Function(s) New XElement("Item", s))))
                Else
                    el.SetElementValue(p.Name, If(value Is Nothing, "", value.ToString()))
                End If
            Next
        End Sub

        Private Sub ApplyXml(ByVal root As XElement)
            ReadElements(Me, root)
            If root.Element("Profiles") Is Nothing Then Return
            Dim read As New Dictionary(Of String, Profile)
            For Each el As XElement In root.Element("Profiles").Elements("Profile")
                Dim p As New Profile(CStr(el.Attribute("Name")))
                ReadElements(p, el)
                read(p.Name) = p
            Next
            If Not read.ContainsKey("Default") Then read("Default") = New Profile("Default")
            _profiles = read
        End Sub

        Private Sub WriteXml(ByVal root As XElement)
            WriteElements(Me, root)
            Dim profilesEl As XElement = root.Element("Profiles")
            If profilesEl Is Nothing Then
                profilesEl = New XElement("Profiles")
                root.Add(profilesEl)
            End If
            For Each el As XElement In profilesEl.Elements("Profile").ToList()
                If Not _profiles.ContainsKey(CStr(el.Attribute("Name"))) Then el.Remove()
            Next
            For Each p As Profile In _profiles.Values
                WriteElements(p, SettingsElement(root, p.Name, True))
            Next
        End Sub

        Private Function IniText() As String
            Dim sb As New StringBuilder("[DCAService]" & vbCrLf)
            For Each key As String In IniKeys
                sb.AppendLine(key & "=" & GetType(DCASettings).GetProperty(key).GetValue(Me, Nothing).ToString())
            Next
            Return sb.ToString()
        End Function

        Private Function Snapshot() As String
            Dim root As New XElement("DCASettings")
            WriteXml(root)
            Return IniText() & root.ToString()
        End Function
#End Region

        ''' <summary>One scan profile: what to scan, how and when.</summary>
        Public Class Profile
            Public Sub New(ByVal profileName As String)
                Name = profileName
            End Sub

            Public Property Name As String
            Public Property MainIPList As New List(Of String)
            Public Property ScanInterval As Integer = 60
            Public Property PerformNetworkScan As Boolean = True
            Public Property PerformLocalScan As Boolean = False
            Public Property Broadcast As Boolean = False
            Public Property EnablePJL As Boolean = True
            Public Property RapidScanEnabled As Boolean = False
            Public Property SNMPRetries As Integer = 1
            Public Property SNMPTimeout As Integer = 2000
            Public Property LocalAgentTimeout As Integer = 5000
            Public Property MaxThreads As Integer = 20
            Public Property WebPageTimeout As Integer = 5000
            Public Property CommunityStrings As String() = {"public"}
            Public Property EnableFocusScan As Boolean = False
            Public Property FocusScanInterval As Integer = 0
            Public Property FocusScanUnit As String = "Minutes"
            Public Property MaskIPs As Boolean = False
            Public Property MaskPhoneNumber As Boolean = False
            Public Property MaskHostPrivateInfo As Boolean = False
            Public Property PerformLocalPush As Boolean = False
            Public Property LocalUser As String = ""
            Public Property LocalDomain As String = ""
            Public Property LocalPass As String = ""
            Public Property LocalCycle As String = ""
            Public Property LocalStartDate As String = ""
            Public Property SNMP3Enabled As Boolean = False
            Public Property SNMP3Context As String = ""
            Public Property SNMP3Authentication As Boolean = False
            Public Property SNMP3Hash As String = ""
            Public Property SNMP3Privacy As Boolean = False
            Public Property SNMP3Encryption As String = ""
            Public Property SNMP3User As String = ""
            Public Property SNMP3UserPassword As String = ""
            Public Property SNMP3EncryptionPassword As String = ""

            ''' <summary>The scan list as an array.</summary>
            Public ReadOnly Property IPList As String()
                Get
                    Return MainIPList.ToArray()
                End Get
            End Property

            ''' <summary>Adds a copy of this profile under another name to the settings.</summary>
            Public Function Clone(ByVal profileName As String) As Profile
                Dim copy As Profile = CType(MemberwiseClone(), Profile)
                copy.Name = profileName
                copy.MainIPList = New List(Of String)(MainIPList)
                copy.CommunityStrings = CType(CommunityStrings.Clone(), String())
                DCASettings.GetInstance().Profiles(profileName) = copy
                Return copy
            End Function
        End Class

    End Class

End Namespace
