Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Namespace FirmwareUpdate
''' <summary>
''' Fetches firmware images for a network device and then pushes them to it. Every constructor runs
''' Load straight away, which fills m_dicFirmwareFiles. The keys are model keys, and the values are
''' local file paths under the DCA directory. The files come either from a caller-supplied list or
''' from the online firmware listings read by DownloadFirmware. SendFirmware must be called after
''' construction: it walks that dictionary and sends each file either as raw bytes over TCP or by
''' FTP, depending on the product type.
''' </summary>
Public Class FirmwareUpdater

    Private Const PFIRMWARE_HP As String = "http://ftp.hp.com/pub/networking/software/pfirmware/pfirmware.glf"
    Private Const FIRMWARE_HP As String = "http://ftp.hp.com/pub/networking/software/jetdirect/firmware/firmware.glf"

#Region "Variables"
    ''' <summary>
    ''' ProductType relating to the type of firmware to be loaded
    ''' </summary>
    Dim m_sProductType As String

    ''' <summary>
    ''' Build identifier of the firmware
    ''' </summary>
    Dim m_sBuild As String

    ''' <summary>
    ''' Used to store the user settable model list
    ''' </summary>
    Dim m_dicUserSettableModelList As Dictionary(Of String, String)

    ''' <summary>
    ''' IP Address of the device
    ''' </summary>
    Dim m_ipAddress As IPAddress

    ''' <summary>
    ''' Used to store the list of firmware file paths
    ''' </summary>
    Dim m_dicFirmwareFiles As New Dictionary(Of String, String)

    ''' <summary>
    ''' used by FTP
    ''' </summary>
    Private m_sUsername As String

    ''' <summary>
    ''' used by FTP
    ''' </summary>
    Private m_sPassword As String

    ''' <summary>
    ''' Private because it is set through the constructors
    ''' </summary>
    Private m_settingsProxy As ProxyBuilder.ProxySettings

    ''' <summary>
    ''' One logger shared by all instances. Load uses it to report a firmware file that could not be
    ''' registered or downloaded, without stopping the other files.
    ''' </summary>
    Private Shared Log As New Logger(ResourceStrings.GetResourceString(923), ResourceStrings.GetResourceString(978))
#End Region

    ''' <summary>
    ''' Loads the firmware files for a device
    ''' </summary>
    Public Sub New(ByVal sProductType As String, ByVal sBuild As String, ByVal ipAddress As IPAddress, _
                   ByVal dicUserSettableModelList As Dictionary(Of String, String), ByVal sisUsername As String, _
                   ByVal sisPassword As String, ByVal settingsProxy As ProxyBuilder.ProxySettings)

        ' All downloading happens here, synchronously, before the constructor returns.
        Load(sProductType, sBuild, ipAddress, dicUserSettableModelList, sisUsername, sisPassword, settingsProxy)

    End Sub

    ''' <summary>
    ''' Without credentials, empty strings are stored. For one product type, UploadFileToPrinter
    ''' later replaces empty credentials with a built-in value.
    ''' </summary>
    Public Sub New(ByVal sProductType As String, ByVal sBuild As String, ByVal ipAddress As IPAddress, _
                   ByVal dicUserSettableModelList As Dictionary(Of String, String), ByVal settingsProxy As ProxyBuilder.ProxySettings)

        Load(sProductType, sBuild, ipAddress, dicUserSettableModelList, "", "", settingsProxy)

    End Sub


    ''' <summary>
    ''' A file list whose keys are all blank (or no list at all) is treated like no list, so the
    ''' firmware listings are downloaded instead.
    ''' </summary>
    Public Sub New(ByVal sProductType As String, ByVal sBuild As String, ByVal ipAddress As IPAddress, _
                   ByVal dicUserSettableModelList As Dictionary(Of String, String), ByVal dicFirmwareFiles As Dictionary(Of String, String), ByVal settingsProxy As ProxyBuilder.ProxySettings)

        Load(sProductType, sBuild, ipAddress, dicUserSettableModelList, "", "", settingsProxy, dicFirmwareFiles)

    End Sub

    Public Sub New(ByVal sProductType As String, ByVal sBuild As String, ByVal ipAddress As IPAddress, _
                   ByVal dicUserSettableModelList As Dictionary(Of String, String), ByVal dicFirmwareFiles As Dictionary(Of String, String), ByVal sisUsername As String, _
                   ByVal sisPassword As String, ByVal settingsProxy As ProxyBuilder.ProxySettings)

        Load(sProductType, sBuild, ipAddress, dicUserSettableModelList, sisUsername, sisPassword, settingsProxy, dicFirmwareFiles)

    End Sub

    ''' <summary>
    ''' Initializes variables
    ''' </summary>
    Private Sub Load(ByVal sProductType As String, ByVal sBuild As String, ByVal ipAddress As IPAddress, _
                   ByVal dicUserSettableModelList As Dictionary(Of String, String), ByVal sisUsername As String, _
                   ByVal sisPassword As String, ByVal settingsProxy As ProxyBuilder.ProxySettings, Optional ByVal dicFirmwareFiles As Dictionary(Of String, String) = Nothing)

        m_settingsProxy = settingsProxy

        m_sProductType = sProductType
        ' Normalises one product type name to the one that DownloadFirmware and SendFirmware match
        ' on, so both spellings take the same path.
        If (m_sProductType = ResourceStrings.GetResourceString(159)) Then
            m_sProductType = ResourceStrings.GetResourceString(190)
        End If

        m_sBuild = sBuild
        m_dicUserSettableModelList = dicUserSettableModelList
        m_ipAddress = ipAddress

        Me.m_sUsername = sisUsername
        Me.m_sPassword = sisPassword

        ' Downloading from the listings is chosen only when dicFirmwareFiles is Nothing or every
        ' key is blank after trimming. A single non-blank key switches to the caller's list.
        Dim bDownload As Boolean = True
        If Not IsNothing(dicFirmwareFiles) Then
            For Each kvpFile As KeyValuePair(Of String, String) In dicFirmwareFiles
                If (Not String.IsNullOrEmpty(kvpFile.Key.Trim)) Then
                    bDownload = False
                    Exit For
                End If
            Next
        End If

        If bDownload Then
            'download firmware
            DownloadFirmware()
            ' The listing path and the caller-list path never both run; either one alone fills
            ' m_dicFirmwareFiles.
            Return
        End If

        ' copy the file names into the file list
        For Each kvpFile As KeyValuePair(Of String, String) In dicFirmwareFiles

            ' Entries with blank keys are ignored. For example, {"" -> x, "A" -> y} registers only
            ' "A".
            If (Not String.IsNullOrEmpty(kvpFile.Key.Trim)) Then
                Try
                    ' The local name keeps only the file-name part of the value, which may be a
                    ' URL. Two values ending in the same file name therefore share one local file.
                    Dim sFirmwareFileName As String = AppPaths.DCADirectory() & ResourceStrings.GetResourceString(195) & IO.Path.GetFileName(kvpFile.Value.Trim)
                    ' If two keys become equal after trimming, Add throws here; the catch logs the
                    ' file and the loop moves on.
                    m_dicFirmwareFiles.Add(kvpFile.Key.Trim, sFirmwareFileName)

                    ' download the file if it does not exist
                    If Not IO.File.Exists(sFirmwareFileName) Then
                        If (Not IO.Directory.Exists(AppPaths.DCADirectory() & ResourceStrings.GetResourceString(195))) Then
                            IO.Directory.CreateDirectory(AppPaths.DCADirectory() & ResourceStrings.GetResourceString(195))
                        End If
                        Dim wc As New WebClient
                        ' The proxy is chosen for each URL from the stored proxy settings.
                        wc.Proxy = ProxyBuilder.GetWebProxy(kvpFile.Value.Trim, m_settingsProxy)
                        wc.DownloadFile(kvpFile.Value.Trim, sFirmwareFileName)
                    End If
                Catch ex As Exception
                    ' Any failure for this file is logged with its URL, and the loop continues
                    ' with the next entry.
                    Log.SendErrorMessage(ResourceStrings.GetResourceString(216), New Object() {kvpFile.Value.Trim})
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the firmware listing for each entry of the user settable model list and
    ''' downloads the firmware file into the DCA directory
    ''' </summary>
    Private Function DownloadFirmware() As UpdateStatus()
        ' Returns one status per entry of the user-settable model list, indexed in the
        ' dictionary's enumeration order. Load does not use the result.
        Dim status As UpdateStatus() = Nothing

        Try
            ' An empty model list gives an empty array. A Nothing list throws here, and the outer
            ' catch returns a single Failed.
            ReDim status(m_dicUserSettableModelList.Count - 1)
            ' Section name looked up in the downloaded listing: the product type, a separator and
            ' the build.
            Dim sFirmwareFileBeginning As String = m_sProductType & ResourceStrings.GetResourceString(265) & m_sBuild

            Dim j As Integer = 0
            For Each kvpEntry As KeyValuePair(Of String, String) In m_dicUserSettableModelList

                Try
                    ' Only the normalised product type downloads anything; every other type marks
                    ' each entry Skipped.
                    Select Case m_sProductType.Trim.ToUpper
                        Case ResourceStrings.GetResourceString(190)
                            Dim sFirmwareURI As String = ""
                            Dim sFirmwareFile As String = ""
                            Dim sFirmwareVersion As String = ""
                            Dim sConfig As String = ""

                            ' The model key picks which listing to fetch. Any other key exits the
                            ' Select, leaving status(j) at its default value, Succeeded, with no
                            ' file registered.
                            If kvpEntry.Key.ToUpper.Trim = ResourceStrings.GetResourceString(268) Then
                                sConfig = New WebClient().DownloadString(ResourceStrings.GetResourceString(299))
                            ElseIf kvpEntry.Key.ToUpper.Trim = ResourceStrings.GetResourceString(431) Then
                                sConfig = New WebClient().DownloadString(ResourceStrings.GetResourceString(468))
                            Else
                                Exit Select
                            End If

                            Dim reader As New ConfigReader(sConfig.ToCharArray)
                            sFirmwareURI = reader.Item(sFirmwareFileBeginning).Item(ResourceStrings.GetResourceString(616), "")
                            sFirmwareFile = reader.Item(sFirmwareFileBeginning).Item(ResourceStrings.GetResourceString(625), "")
                            ' Two model keys read their version from different fields of the same
                            ' section.
                            sFirmwareVersion = CStr(IIf(kvpEntry.Key.ToUpper.Trim = ResourceStrings.GetResourceString(268), reader.Item(sFirmwareFileBeginning).Item(ResourceStrings.GetResourceString(634), ""), reader.Item(sFirmwareFileBeginning).Item(ResourceStrings.GetResourceString(643), "")))

                            ' Missing device version, listing version or file name gives Skipped.
                            If kvpEntry.Value.Trim <> "" AndAlso sFirmwareVersion.Trim <> "" AndAlso sFirmwareFile.Trim <> "" Then
                                ' The versions are compared as strings, not numbers, using the
                                ' project's Option Compare setting. If the listing's version is
                                ' equal to or below the device's, the entry is marked Incompatible
                                ' and nothing is downloaded.
                                If Not (sFirmwareVersion > kvpEntry.Value.Trim) Then
                                    status(j) = UpdateStatus.Incompatible
                                    Exit Select
                                End If
                            Else
                                status(j) = UpdateStatus.Skipped
                                Exit Select
                            End If

                            Dim sFirmwareFileName As String = AppPaths.DCADirectory() & ResourceStrings.GetResourceString(195) & IO.Path.GetFileName(sFirmwareFile.Trim)
                            ' The file is registered under the model key before downloading. A
                            ' failed download still leaves the entry in the list, although the
                            ' status is Failed.
                            m_dicFirmwareFiles.Add(kvpEntry.Key.Trim, sFirmwareFileName)

                            ' download the file if it does not exist
                            If Not IO.File.Exists(sFirmwareFileName) Then
                                If (Not IO.Directory.Exists(AppPaths.DCADirectory() & ResourceStrings.GetResourceString(195))) Then
                                    IO.Directory.CreateDirectory(AppPaths.DCADirectory() & ResourceStrings.GetResourceString(195))
                                End If
                                Dim wc As New WebClient
                                wc.Proxy = ProxyBuilder.GetWebProxy(sFirmwareURI, m_settingsProxy)
                                wc.DownloadFile(sFirmwareURI, sFirmwareFileName)
                            End If

                            status(j) = UpdateStatus.Succeeded

                        Case Else
                            status(j) = UpdateStatus.Skipped

                    End Select

                Catch ex As Exception
                    ' One failing entry does not stop the others. j still advances so the indices
                    ' stay aligned with the entries.
                    status(j) = UpdateStatus.Failed
                End Try

                j += 1
            Next

        Catch ex As Exception
            ' An error outside the loop discards any partial results and returns a single Failed.
            ReDim status(0)
            status(0) = UpdateStatus.Failed
        End Try

        Return status
    End Function

#Region "FilePath Users"
    ''' <summary>
    ''' Sends the firmware file to the device over a socket
    ''' </summary>
    Private Function SendFileToPrinter(ByVal sFirmwareFile As String) As TransferResult
        ' Create a new socket that connects to the remote device on port 9100.
        ' Networks Hardware Porting Manual Version 1.4 states that "Jetdirect acts as
        ' a TCP server and will accept connections on the port 9100 (0x238c)..."

        Dim iBytesSent As Int32
        ' Both handles are declared outside the Try so that the Finally block can close whichever
        ' of them was opened.
        Dim fsFirmware As FileStream = Nothing
        Dim deviceSocket As Socket = Nothing

        Try
            fsFirmware = New FileStream(sFirmwareFile, FileMode.Open, FileAccess.Read)
            Dim iBytesToTransfer As Long = fsFirmware.Length
            Dim iTotalBytesSent As Long = 0

            ' The TCP server is on the device's IP with port 9100.

            Dim hostEndPoint As IPEndPoint = New IPEndPoint(m_ipAddress, 9100)
            ' The socket uses the address family of the device address, so IPv4 and IPv6 addresses
            ' both work.
            deviceSocket = New Socket(m_ipAddress.AddressFamily, SocketType.Stream, ProtocolType.Tcp)

            ' Set the timeout to 10 minutes
            deviceSocket.SendTimeout = 600000

            ' open connection
            deviceSocket.Connect(hostEndPoint)

            ' The array holds 2049 bytes, but each read fills at most 2048 of them.
            Dim bin(2048) As Byte

            ' Loop and send all of the bytes to the open socket stream while
            ' reading from the file stream.

            While SetReturnInt(iBytesSent, fsFirmware.Read(bin, 0, 2048)) > 0

                ' If the socket accepts fewer bytes than were read, an exception is thrown and the
                ' method returns Failed.
                If deviceSocket.Send(bin, iBytesSent, SocketFlags.None) <> iBytesSent Then
                    Throw New Exception(ResourceStrings.GetResourceString(658))
                End If

                iTotalBytesSent += iBytesSent
            End While

            ' Shutting down the sending side tells the device the image is complete, while the
            ' socket can still receive.
            deviceSocket.Shutdown(SocketShutdown.Send)
            ' receive the response

            Dim bytesReceived(256) As Byte
            Dim numBytes As Int32

            ' Reads and discards the device's reply until it closes the connection (Receive
            ' returns 0). Only then is the transfer counted as Succeeded.
            Do
                numBytes = deviceSocket.Receive(bytesReceived)
            Loop While numBytes > 0

            Return TransferResult.Succeeded

        Catch ex As Exception
            ' Any error, including a timeout, failed connect or missing file, is reduced to
            ' Failed; the exception itself is not kept.
            Return TransferResult.Failed
        Finally
            If Not IsNothing(deviceSocket) Then
                deviceSocket.Close()
            End If
            If Not IsNothing(fsFirmware) Then
                fsFirmware.Close()
            End If
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Uploads the firmware file to the device by FTP
    ''' </summary>
    Private Function UploadFileToPrinter(ByVal sFirmwareFile As String) As TransferResult
        Try
            ' The base FTP URL is built around the device IP. What gets appended depends on the
            ' product type.
            Dim sURL As String = ResourceStrings.GetResourceString(798) & m_ipAddress.ToString & ResourceStrings.GetResourceString(811)
            Dim bPassive As Boolean = True
            ' For one product type, files with a particular ending go under an extra path segment
            ' and use active mode. Other files are placed directly after the base URL in passive
            ' mode. Types matching neither branch get no file name appended.
            If m_sProductType.Trim.ToUpper = ResourceStrings.GetResourceString(814) Then
                If sFirmwareFile.ToUpper.Trim.EndsWith(ResourceStrings.GetResourceString(829)) Then
                    sURL = sURL & ResourceStrings.GetResourceString(838) & System.IO.Path.GetFileName(sFirmwareFile.Trim)
                    bPassive = False
                Else
                    sURL &= System.IO.Path.GetFileName(sFirmwareFile.Trim)
                End If
            ElseIf m_sProductType.Trim.ToUpper = ResourceStrings.GetResourceString(859) Then
                sURL &= System.IO.Path.GetFileName(sFirmwareFile.Trim)
            End If

            ' The result is narrowed to FtpWebRequest, so a URL that does not produce an FTP
            ' request throws and returns Failed.
            Dim ftpRequest As System.Net.FtpWebRequest = System.Net.WebRequest.Create(sURL)
            If m_sProductType.Trim.ToUpper = ResourceStrings.GetResourceString(814) Then

                ' A blank username or password is replaced with a built-in value. This changes the
                ' fields, so later uploads from the same instance reuse it.
                If m_sUsername.Trim = "" Then
                    m_sUsername = ResourceStrings.GetResourceString(874)
                End If

                If m_sPassword.Trim = "" Then
                    m_sPassword = ResourceStrings.GetResourceString(874)
                End If

            End If
            ftpRequest.Credentials = New System.Net.NetworkCredential(m_sUsername, m_sPassword)
            ftpRequest.UseBinary = True
            ftpRequest.UsePassive = bPassive
            ftpRequest.Method = ResourceStrings.GetResourceString(887)


            ' open file
            Dim br As New BinaryReader(New FileStream(sFirmwareFile.Trim, FileMode.Open))
            ' The whole file is loaded into memory. A file longer than Integer.MaxValue bytes
            ' overflows CInt and ends in Failed.
            Dim content As Byte() = br.ReadBytes(CInt(br.BaseStream.Length))
            br.Close()

            ' begin ftp put
            Dim reqstrm As IO.Stream = ftpRequest.GetRequestStream
            reqstrm.Write(content, 0, content.Length)
            reqstrm.Close()

            Dim ftpResponse As System.Net.FtpWebResponse = ftpRequest.GetResponse
            Try
                ' The upload counts as done only on FTP reply 226, 200 or 250. Any other reply
                ' gives Failed.
                If ftpResponse.StatusCode = System.Net.FtpStatusCode.ClosingData _
                        Or ftpResponse.StatusCode = System.Net.FtpStatusCode.CommandOK _
                        Or ftpResponse.StatusCode = System.Net.FtpStatusCode.FileActionOK Then
                    Return TransferResult.Succeeded
                Else
                    Return TransferResult.Failed
                End If
            Finally
                ftpResponse.Close()
            End Try
        Catch ex As Exception
            Return TransferResult.Failed
        End Try
    End Function

    ''' <summary>
    ''' Stores newVal in ref and returns it, letting the While condition read a chunk and test its
    ''' length in one expression. For example, a last read of 512 bytes sends 512, and the next read
    ''' of 0 ends the loop.
    ''' </summary>
    Private Function SetReturnInt(ByRef ref As Int32, ByVal newVal As Integer) As Integer
        ref = newVal
        Return ref
    End Function

    ''' <summary>
    ''' Sends each firmware file in the file list to the device
    ''' </summary>
    Public Function SendFirmware() As TransferResult()
        ' Collected as UpdateStatus so that Skipped can be recorded, then converted to
        ' TransferResult at the end.
        Dim status As UpdateStatus() = Nothing

        Try
            ' One slot per registered file. An empty list gives an empty array.
            ReDim status(m_dicFirmwareFiles.Count - 1)

            Dim j As Integer = 0
            For Each kvpFile As KeyValuePair(Of String, String) In m_dicFirmwareFiles

                Try
                    Select Case m_sProductType.Trim.ToUpper
                        Case ResourceStrings.GetResourceString(190)
                            If kvpFile.Key.ToUpper.Trim = ResourceStrings.GetResourceString(268) Or kvpFile.Key.ToUpper.Trim = ResourceStrings.GetResourceString(431) Then
                                ' TransferResult is cast into UpdateStatus: Succeeded (0) and
                                ' Failed (1) keep their values.
                                status(j) = CType(SendFileToPrinter(kvpFile.Value.Trim), UpdateStatus)
                            Else
                                status(j) = UpdateStatus.Skipped
                            End If

                        Case ResourceStrings.GetResourceString(814), ResourceStrings.GetResourceString(859)
                            If kvpFile.Key.ToUpper.Trim = ResourceStrings.GetResourceString(896) Then
                                ' The untrimmed path is passed, because UploadFileToPrinter trims
                                ' it itself.
                                status(j) = CType(UploadFileToPrinter(kvpFile.Value), UpdateStatus)
                            Else
                                status(j) = UpdateStatus.Skipped
                            End If

                        Case Else
                            ' An unknown product type fails every file, rather than skipping it.
                            status(j) = UpdateStatus.Failed

                    End Select

                Catch ex As Exception
                    status(j) = UpdateStatus.Failed
                End Try

                j += 1
            Next

        Catch ex As Exception
            ReDim status(0)
            status(0) = UpdateStatus.Failed
        End Try

        ' Skipped (3) has no TransferResult counterpart, so it is rewritten as Incompatible (2).
        ' After that, each value reads as Succeeded, Failed or Unsupported.
        For i As Integer = 0 To status.Length - 1
            If status(i) = UpdateStatus.Skipped Then
                status(i) = UpdateStatus.Incompatible
            End If
        Next

        ' The array is reinterpreted rather than converted element by element, which relies on
        ' both enums sharing the same underlying integer type.
        Return CType(CObj(status), TransferResult())
    End Function

    ''' <summary>
    ''' Values 0 to 2 must match TransferResult, because SendFirmware moves values between the two
    ''' enums by number.
    ''' </summary>
    Private Enum UpdateStatus
        Succeeded = 0
        Failed = 1
        Incompatible = 2
        Skipped = 3
    End Enum

    Public Enum TransferResult
        Succeeded = 0
        Failed = 1
        Unsupported = 2
    End Enum

End Class
End Namespace
