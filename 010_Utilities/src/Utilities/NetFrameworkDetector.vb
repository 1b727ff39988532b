' Works out which .NET Framework versions are installed on a remote machine. DetectRemoteFramework
' pings the target first. It then reads setup keys from the remote LocalMachine registry. Only
' when that adds no versions does it open a WMI scope, impersonate, and scan the directory names
' under a path built from StdRegProv for the highest "vX.Y" folder. Every helper fills one
' DetectionResult passed ByRef, and its VersionCollection can be sorted to report the latest
' version and service pack. A shared cancel flag lets the WMI class query stop between its steps.
Imports System.Management
Imports System.Net.NetworkInformation
Imports Microsoft.Win32

Namespace Utilities
    Public Class NetFrameworkDetector

#Region " Variables "

        ''' <summary>
        ''' Registry path under LocalMachine. It is read for the InstallRoot value, and the WMI
        ''' query also matches it inside each object's Name.
        ''' </summary>
        Private Const _FrameworkRoot As String = "Software\Microsoft\.NETFramework"
        ''' <summary>
        ''' Ends with a backslash, so subkey names such as "v3.5" or "Setup" are appended directly.
        ''' </summary>
        Private Const _DotNetSetupVersionRoot As String = "Software\Microsoft\NET Framework Setup\NDP\"
        Private Const _DotNetEnterpriseRoot As Int32 = &H80000002
        ''' <summary>
        ''' Shared, so one value covers every instance of the detector at once.
        ''' </summary>
        Private Shared _ShuttingDown As Boolean

#End Region

        ''' <summary>
        ''' Setting this to True makes QueryRegistryCurentFrameworks return at its next check, or
        ''' leave its result loop early without marking success.
        ''' </summary>
        Public Shared Property CancelRequested As Boolean
            Get
                Return _ShuttingDown
            End Get
            Set(ByVal value As Boolean)
                _ShuttingDown = value
            End Set
        End Property

#Region " Common Methods "

        ''' <summary>
        ''' Connects to WMI for an argmented machine
        ''' </summary>
        Protected Function ConnectToScope(ByVal AddressName As String, _
                                          ByVal Username As String, _
                                          ByVal Password As String, _
                                          ByVal RootNamespace As String, _
                                          Optional ByVal UseCurrentUser As Boolean = False) _
                                       As ScopeConnection

            ' ScopeConnection is a structure, so its fields start as Nothing. Callers treat a
            ' Nothing Path as a failed connection.
            Dim output As ScopeConnection
            Try
                Dim connOptions As New ConnectionOptions()
                ' When the current user is requested, no credentials are set and the caller's own
                ' identity is used for the connection.
                If Not UseCurrentUser Then
                    connOptions.Username = Username
                    connOptions.Password = Password
                End If
                ' For example, AddressName "srv01" and RootNamespace "root\default" give the path
                ' "\\srv01\root\default".
                Dim managePath As New ManagementPath("\\" & AddressName & "\" & RootNamespace)
                Dim manageScope As New ManagementScope(managePath, connOptions)
                Try
                    manageScope.Connect()
                    output.Scope = manageScope
                    output.Path = managePath
                Catch ex As Exception
                    ' if we fail first pass.. use current user creds
                    If Not UseCurrentUser Then
                        ' Retries once with the current identity. The nested call passes True, so
                        ' its own catch does not retry again, and a second failure leaves the
                        ' empty structure.
                        output = ConnectToScope(AddressName, Username, Password, RootNamespace, True)
                    End If
                End Try
                Return output
            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Gets the default query to the root object of the wmi registry path structure
        ''' </summary>
        Private Function GetDefaultKey(ByVal manageScope As ManagementScope) As String
            Dim output As String = "Default"
            Try

                ' Only the first StdRegProv instance returned is used. If none are returned,
                ' output stays "Default".
                Dim query As New SelectQuery("SELECT * FROM StdRegProv")
                Dim querySearch As New ManagementObjectSearcher(manageScope, query)
                For Each instance As ManagementObject In querySearch.Get

                    output = CStr(instance("sSubKeyName"))
                    Exit For
                Next
                ' Keeps the text before the first backslash, so "Abc\Def" becomes "Abc". With no
                ' backslash, IndexOf gives -1 and Substring throws, so the catch falls back to
                ' "Default".
                output = output.Substring(0, output.IndexOf("\"))


            Catch ex As Exception
                output = "Default"
            End Try
            ' Both paths add the same suffix, so the result is either "Default\Classes\" or
            ' "<first segment>\Classes\".
            Return output & "\Classes\"

        End Function

        ''' <summary>
        ''' gets all the subkeys from the Wmiconnected root object
        ''' </summary>
        Private Function GetAllSubKeys(ByVal CnName As String, ByVal CurrentConnection As ScopeConnection, _
                                       ByRef FrameworkData As DetectionResult) As String()
            Try
                ' Joined into a UNC path, for example "\\srv01\Default\Classes\". The trailing
                ' empty element adds nothing.
                Dim path As String() = New String() {"\\", CnName, "\", _
                                                     GetDefaultKey(CurrentConnection.Scope), String.Empty}

                Dim fullPath As String = String.Concat(path)
                ' InstallPath is assigned before the directory listing, so it keeps this path even
                ' when GetDirectories throws.
                FrameworkData.InstallPath = fullPath
                ' Reads the path through the file system rather than WMI and returns the full path
                ' of each child directory.
                Return System.IO.Directory.GetDirectories(fullPath)
            Catch ex As Exception
                ' Nothing signals failure. GetFrameworkVersion then returns 0, and no version is
                ' added.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Gets the framework version number of a wmi framework key
        ''' </summary>
        Private Shared Function GetFrameworkVersion(ByVal inputArray As String()) As Decimal
            ' Stays 0 when the input is Nothing, empty, or has no folder name that parses. Callers
            ' use 0 to mean "nothing found".
            Dim VersionNumber As Decimal = 0.0
            If inputArray IsNot Nothing Then
                If inputArray.Length > 0 Then
                    For Each version In inputArray
                        Try
                            ' we get a folder path with a path variable in the last index. data is seperated with \
                            Dim detailArray As String() = version.Split("\"c)
                            If detailArray Is Nothing OrElse detailArray.Length = 0 Then
                                Continue For
                            Else
                                ' Only the final path segment, the folder name, is inspected.
                                Dim lastItem As String = detailArray(detailArray.Length - 1)
                                If (lastItem.StartsWith("v")) Then
                                    If lastItem.Contains(".") Then
                                        ' The leading "v" is removed before parsing. "v4.0.30319"
                                        ' becomes Version 4.0.30319, while a name like "v2" with
                                        ' no dot is skipped at the check above.
                                        Dim found As New System.Version(lastItem.Remove(0, 1))
                                        If Convert.ToDouble(VersionNumber) < found.Major & "." & found.Minor Then
                                            ' Keeps only Major.Minor and only if it exceeds the
                                            ' current best. Folders v2.0.50727 and v4.0.30319 give
                                            ' 2.0 and then 4.0, so the result is 4.0.
                                            VersionNumber = found.Major & "." & found.Minor
                                        End If

                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' A folder name that System.Version cannot parse throws and is
                            ' skipped, so one bad name does not stop the scan.
                            Continue For
                        End Try
                    Next
                End If
            End If
            Return VersionNumber
        End Function

        ''' <summary>
        ''' reads the installed framework versions from the remote registry
        ''' </summary>
        Private Sub GetMasterRegistryKey(ByVal cnName As String, ByRef FrameworkData As DetectionResult)
            ' Any exception, such as an unreachable remote registry service, returns quietly and
            ' leaves Succeeded as it was.
            Try
                ' bind our registry path to the remote machine
                Using RemoteHive As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, cnName)

                    ' assign the connection type
                    FrameworkData.Source = DetectionSource.Registry

                    ' assign our registrykey
                    Using RootKey As RegistryKey = RemoteHive.OpenSubKey(_FrameworkRoot, False)
                        If RootKey IsNot Nothing Then
                            ' InstallPath comes from the InstallRoot value when the key exists,
                            ' otherwise it keeps its previous value.
                            FrameworkData.InstallPath = CStr(RootKey.GetValue("InstallRoot"))
                        End If
                    End Using

                    ' known versions of framework
                    Dim NetFrameworkNames As New VersionNameMap

                    ' Without the setup root, the else branch sets Succeeded to False, so
                    ' DetectRemoteFramework falls back to the WMI scan.
                    Using SetupRoot As RegistryKey = RemoteHive.OpenSubKey(_DotNetSetupVersionRoot, False)
                        If Not IsNothing(SetupRoot) Then

                            ' framework 1 is different than the rest
                            Try
                                ' Version 1.0 is recorded as soon as a "Setup" subkey exists; none
                                ' of its values are read.
                                Using SetupKey As RegistryKey = RemoteHive.OpenSubKey(_DotNetSetupVersionRoot & "Setup", False)
                                    If SetupKey IsNot Nothing Then
                                        FrameworkData.Versions._entries.Add(New VersionCollection.VersionEntry(1D))
                                    End If
                                End Using

                                ' check if setup is present
                                Using FoldName As RegistryKey = RemoteHive.OpenSubKey(_DotNetSetupVersionRoot & "v1.1.4322", False)
                                    If FoldName IsNot Nothing Then
                                        If FoldName.GetValue("Install") IsNot Nothing Then
                                            ' Version 1.1 is recorded when the v1.1.4322 key has
                                            ' any Install value. Because the name map also holds
                                            ' 1.1, the same version can be added twice.
                                            FrameworkData.Versions._entries.Add(New VersionCollection.VersionEntry(1.1D))
                                        End If
                                    End If
                                End Using
                            Catch ex As Exception
                                ' ignore it
                            End Try

                            For Each VersionOption As KeyValuePair(Of Decimal, String) In NetFrameworkNames._versionNames
                                ' Each map value becomes a subkey name, so 2D is looked up as
                                ' "v2.0.50727".
                                Using CheckSetupKey As RegistryKey = RemoteHive.OpenSubKey(_DotNetSetupVersionRoot & "v" & VersionOption.Value, False)
                                    If CheckSetupKey IsNot Nothing Then
                                        ' A positive Install value adds the plain version. A
                                        ' positive SP value then adds a second entry with that
                                        ' service pack, which sorts above the plain one.
                                        If CheckSetupKey.GetValue("Install") > 0 Then
                                            FrameworkData.Versions._entries.Add(New VersionCollection.VersionEntry(VersionOption.Key))
                                        End If
                                        If CheckSetupKey.GetValue("SP") > 0 Then
                                            FrameworkData.Versions._entries.Add(New VersionCollection.VersionEntry(VersionOption.Key, _
                                                                                                                   CInt(CheckSetupKey.GetValue("SP"))))
                                        End If
                                    End If
                                End Using
                            Next
                            ' Succeeded is set only when at least one entry was added, counting
                            ' both the 1.0/1.1 checks and the loop.
                            If FrameworkData.Versions._entries.Count > 0 Then
                                FrameworkData.Succeeded = True
                            End If
                        Else
                            FrameworkData.Succeeded = False
                        End If
                    End Using
                End Using
            Catch ex As Exception
                Return
            End Try


        End Sub

        ''' <summary>
        ''' Queries the WMI class named by cnWMIClass for objects whose Name holds the framework
        ''' registry path. The cancel flag is checked before connecting, after connecting, on each
        ''' result and after the loop.
        ''' </summary>
        Private Sub QueryRegistryCurentFrameworks(ByVal cnName As String, _
                                                  ByVal cnUsername As String, _
                                                  ByVal cnPassword As String, _
                                                  ByVal cnWMIClass As String, _
                                                  ByVal cnTimeout As Integer, _
                                                  ByRef frameWorkData As DetectionResult)

            Dim versionCorret As String
            Dim sScope As String
            Try
                If _ShuttingDown = True Then
                    Return
                End If

                Dim WmiReader As New WmiConnection(cnName, cnUsername, cnPassword, cnWMIClass)
                If _ShuttingDown = True Then
                    Return
                End If

                ' Results are read lazily, so a slow target can block here until cnTimeout allows
                ' the query to end.
                For Each wmiObject As ManagementObject In WmiReader.CreateSearcher(cnWMIClass, cnTimeout, False).Get()
                    If _ShuttingDown = True Then
                        Exit For
                    End If

                    frameWorkData.Source = DetectionSource.Wmi

                    sScope = wmiObject.Item("Name").ToString
                    ' Both conditions must hold; And evaluates both sides, and the second test is
                    ' the word "Framework".
                    If sScope.Contains(_FrameworkRoot) And sScope.Contains("Framework") Then
                        ' Only the first three characters of the Default value are kept, so
                        ' "4.0.30319" becomes "4.0". A value shorter than three characters throws
                        ' and ends the whole query without success.
                        versionCorret = wmiObject.Item("Default").ToString.Substring(0, 3)

                        ' A non-numeric prefix makes CDbl throw, which the general catch swallows.
                        ' A zero version is skipped.
                        If 0.0 < CDbl(versionCorret) Then
                            ' Overwritten on every match, so it holds the Name of the last
                            ' matching object.
                            frameWorkData.WmiCaption = sScope
                            frameWorkData.Versions._entries.Add(New VersionCollection.VersionEntry(Decimal.Parse(versionCorret)))
                        End If
                    End If
                Next
                If _ShuttingDown = True Then
                    Return
                End If
                ' if we got here return true
                frameWorkData.Succeeded = True
            Catch mex As ManagementException

            Catch AccessExc As UnauthorizedAccessException

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Fallback used when the registry read fails. It connects a WMI scope, then scans folder
        ''' names under a path derived from StdRegProv while impersonating.
        ''' </summary>
        Private Sub GetWmiRegistryFrameworkData(ByVal cnName As String, ByVal cnUsername As String, _
                           ByVal cnPassword As String, ByVal cnWMIClass As String, ByRef frameWorkData As DetectionResult)

            ' An empty or Nothing username makes ConnectToScope skip explicit credentials from the
            ' first attempt.
            Dim UseCurrentId As Boolean = String.IsNullOrEmpty(cnUsername)

            ' get our wmi management scope
            Dim scope As ScopeConnection = ConnectToScope(cnName, cnUsername, cnPassword, cnWMIClass, UseCurrentId)

            ' A Nothing Path means both connection attempts failed, so nothing is added and
            ' Succeeded is left unchanged.
            If scope.Path IsNot Nothing Then
                Try
                    ' cnWMIClass carries the value DetectRemoteFramework received as cnRootDrive;
                    ' it is also the namespace passed to ConnectToScope above.
                    Using regController As New Impersonator(cnUsername, cnPassword, cnWMIClass, True)
                        If regController.IsImpersonating Then
                            Dim scanned As Decimal = GetFrameworkVersion(GetAllSubKeys(cnName, scope, frameWorkData))
                            If scanned > 0 Then
                                frameWorkData.Versions._entries.Add(New VersionCollection.VersionEntry(scanned))
                            End If
                        Else
                            ' Thrown only to jump to the empty catch below, so a failed
                            ' impersonation adds no version.
                            Throw New System.Exception
                        End If
                    End Using
                Catch ex As Exception

                End Try
                ' Checks the whole list, so entries already added by the registry read also count
                ' here.
                If frameWorkData.Versions._entries.Count > 0 Then


                    frameWorkData.Succeeded = True
                End If

            End If

        End Sub

        ''' <summary>
        ''' The timeout is in milliseconds. Ping.Send can throw, for example PingException for a
        ''' name that does not resolve, and nothing here catches it.
        ''' </summary>
        Private Function IsReachable(ByVal cnTarget As String, ByVal cnTimeout As Int32) As Boolean

            Using objPing As Ping = New Ping()
                Dim objStatus = objPing.Send(cnTarget, cnTimeout)
                Dim output As Boolean = False

                ' Every status except Success gives False; the unreachable cases only spell out
                ' two of them.
                Select Case objStatus.Status()
                    Case IPStatus.Success
                        ' we are good
                        output = True
                    Case IPStatus.DestinationProtocolUnreachable
                        output = False
                    Case IPStatus.DestinationHostUnreachable
                        output = False
                    Case Else
                        output = False
                End Select

                Return output
            End Using
        End Function

#End Region

#Region " Framework Manager Public "

        ''' <summary>
        ''' Gets the current framework version of a computer name
        ''' </summary>
        Public Function DetectRemoteFramework(ByVal cnName As String, _
                     ByVal cnUsername As String, _
                     ByVal cnPassword As String, _
                     ByVal cnRootDrive As String, _
                     ByVal cnTimeout As Integer) As DetectionResult

            ' assign some variables
            Dim detection As New DetectionResult
            ' if we can't talk to target.. return stop
            If Not IsReachable(cnName, cnTimeout) Then
                ' Returned with Succeeded False and an empty Versions list.
                Return detection
            End If

            ' setup our master registry and assign the framework connections
            GetMasterRegistryKey(cnName, detection)

            ' The WMI fallback runs only when the registry read did not succeed. Every branch
            ' returns the same detection object.
            If detection.Succeeded = False Then

                ' if everything failed then try the older wmi version
                GetWmiRegistryFrameworkData(cnName, cnUsername, cnPassword, cnRootDrive, detection)
                If detection.Succeeded = True Then

                    Return detection
                End If

                Return detection
            Else
                Return detection
            End If
        End Function

#End Region

#Region " Types "

        ''' <summary>
        ''' Keys are the version numbers recorded in results. Values are the setup subkey names
        ''' without their leading "v".
        ''' </summary>
        Private Class VersionNameMap
            Public _versionNames As Dictionary(Of Decimal, String)

            Public Sub New()
                _versionNames = New Dictionary(Of Decimal, String)()
                _versionNames.Add(1.1D, "1.1")
                _versionNames.Add(2D, "2.0.50727")
                _versionNames.Add(3D, "3.0")
                _versionNames.Add(3.5D, "3.5")
                _versionNames.Add(4D, "4")
            End Sub
        End Class

        Public Class VersionCollection
            Public _entries As List(Of VersionEntry)

            Public Sub New()
                _entries = New List(Of VersionEntry)()
            End Sub

            ''' <summary>
            ''' Sorts the list in place, which changes the order of _entries, and returns a new
            ''' entry copied from the highest element. Returns Nothing when the list is empty.
            ''' </summary>
            Public Function GetLatest() As VersionEntry
                If _entries IsNot Nothing Then
                    If _entries.Count > 0 Then
                        ' Uses VersionEntry.CompareTo, so the last element has the highest version
                        ' and, among equal versions, the highest service pack.
                        _entries.Sort()
                        Return New VersionEntry(_entries(_entries.Count - 1).Version, _entries(_entries.Count - 1).ServicePack)
                    End If
                End If
                Return Nothing
            End Function

            Public Class VersionEntry
                Implements IComparable

                Public Version As Decimal
                Public ServicePack As Integer = 0

                Public Sub New(ByVal versionNumber As Decimal)
                    Version = versionNumber
                End Sub

                Public Sub New(ByVal versionNumber As Decimal, ByVal servicePackNumber As Integer)
                    Version = versionNumber
                    ServicePack = servicePackNumber
                End Sub

                ''' <summary>
                ''' Orders by Version first and ServicePack second. For example, 3.5 SP1 is greater
                ''' than 3.5 and less than 4. Passing any other type fails at the CType cast.
                ''' </summary>
                Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                    Dim other As VersionEntry = CType(obj, VersionEntry)
                    If Version > other.Version Then
                        Return 1
                    ElseIf Version = other.Version Then
                        If ServicePack > other.ServicePack Then
                            Return 1
                        ElseIf ServicePack < other.ServicePack Then
                            Return -1
                        Else
                            Return 0
                        End If
                    Else
                        Return -1
                    End If
                End Function

                Public Overrides Function ToString() As String
                    ' Decimal keeps its scale, so 3.5 with service pack 1 prints "3.5 SP1", while
                    ' 4D with no service pack prints "4".
                    Return Version.ToString() & IIf(ServicePack > 0, " SP" & ServicePack.ToString(), String.Empty)
                End Function
            End Class
        End Class

        Public Class DetectionResult
            Public Succeeded As Boolean
            Public Source As DetectionSource
            Public Versions As VersionCollection
            Public WmiCaption As String
            Public InstallPath As String
            Public LastMessage As String

            ''' <summary>
            ''' Chains to the parameterless constructor so that Versions always exists before Source
            ''' is set.
            ''' </summary>
            Friend Sub New(ByVal detectionSource As DetectionSource)
                Me.New()
                Source = detectionSource
            End Sub

            Friend Sub New()
                ' Versions always starts as an empty collection, so helpers can add to _entries
                ' without a null check.
                Succeeded = False
                Versions = New VersionCollection()
            End Sub
        End Class

        Public Enum DetectionSource As Integer
            Registry = 0
            FileSystem = 1
            Wmi = 2
        End Enum

        ''' <summary>
        ''' A value type, so an unassigned instance has Nothing in both fields. That is how
        ''' ConnectToScope reports failure.
        ''' </summary>
        Protected Structure ScopeConnection
            Public Scope As ManagementScope
            Public Path As ManagementPath
        End Structure

#End Region

    End Class


End Namespace
