Imports System.IO
Imports System.Net
Imports System.Net.Sockets

#Region " PrinterFirmwareUpdater "
Partial Public Class PrinterFirmwareUpdater

#Region " Public Enums "

    Public Enum UpdateResult
        Success
        Failure
        Unknown
        Skipped
    End Enum

#End Region

#Region " Private Enums "

    Private Enum ItemResult
        Success
        Failure
        [Error]
        Skipped
    End Enum

#End Region

#Region " Const "

    Private Const DefaultPrinterFirmwareUrl As String = "http://ftp.hp.com/pub/networking/software/pfirmware/pfirmware.glf"
    Private Const DefaultJetDirectFirmwareUrl As String = "http://ftp.hp.com/pub/networking/software/jetdirect/firmware/firmware.glf"

#End Region

#Region " Private Variables "

    Private protocol As String     ' Protocol Used: FTP, HTTP
    Private vendorDirectory As String     ' Last Vendor Directory
    Private vendors As Dictionary(Of String, String)  ' Key Vendor string, Value Directory/URL to get last pfirmware.glf
    Private printerAddress As IPAddress     ' Printer IP Address
    Private downloadedFiles As New Dictionary(Of String, String)  ' Key Vendor string, Value Downloaded pfirmware.glf Path
    Private userName As String      ' User Name For the FTP Connection
    Private password As String      ' Password For the FTP Connection
    Private proxySettings As ProxyFactory.ProxySettings

    Private Shared logger As New EventLogger("MAI", "GlfDownloader")

#End Region

    ''' <summary>Creates a new instance of class.</summary>
    ''' <param name="protocolName">Protocol used to access the printers: FTP, HTTP</param>
    ''' <param name="rootDirectory">Root directory where all the pfirmware.glf dirs reside.</param>
    ''' <param name="printerIp">IP address of printer to update.</param>
    ''' <param name="vendorList">List of all vendors that should be checked</param>
    ''' <param name="ftpUserName">Username for FTP protocol</param>
    ''' <param name="ftpPassword">Password for FTP protocol</param>
    ''' <param name="proxy">Proxy server information for HTTP</param>
    Public Sub New(ByVal protocolName As String, _
                   ByVal rootDirectory As String, ByVal printerIp As IPAddress, _
                   ByVal vendorList As Dictionary(Of String, String), ByVal ftpUserName As String, _
                   ByVal ftpPassword As String, ByVal proxy As ProxyFactory.ProxySettings)

        Initiate(protocolName, rootDirectory, printerIp, vendorList, _
                 ftpUserName, ftpPassword, proxy)

    End Sub

    ''' <summary>Constructor for when the printer doesn't need FTP credintials.</summary>
    ''' <param name="protocolName">Protocol used to access the printers: FTP, HTTP</param>
    ''' <param name="rootDirectory">Root directory where all the pfirmware.glf dirs reside.</param>
    ''' <param name="printerIp">IP address of printer to update.</param>
    ''' <param name="vendorList">List of all vendors that should be checked</param>
    ''' <param name="proxy">Proxy server information for HTTP</param>
    Public Sub New(ByVal protocolName As String, _
                   ByVal rootDirectory As String, ByVal printerIp As IPAddress, _
                   ByVal vendorList As Dictionary(Of String, String), ByVal proxy As ProxyFactory.ProxySettings)


        Initiate(protocolName, rootDirectory, _
                 printerIp, vendorList, "", "", proxy)

    End Sub

    ''' <summary>Constructor for when HTTP and valid URLs are used instead of FTP and directories.</summary>
    ''' <param name="protocolName">Protocol used to access the printers: FTP, HTTP</param>
    ''' <param name="rootDirectory">Root directory where all the pfirmware.glf dirs reside.</param>
    ''' <param name="printerIp">IP address of printer to update.</param>
    ''' <param name="vendorList">List of all vendors that should be checked</param>
    ''' <param name="vendorUrls">The list or keys which will be urls to find the pfirmware.glf file</param>
    ''' <param name="proxy">Proxy server information for HTTP</param>
    Public Sub New(ByVal protocolName As String, _
                   ByVal rootDirectory As String, ByVal printerIp As IPAddress, _
                   ByVal vendorList As Dictionary(Of String, String), ByVal vendorUrls As Dictionary(Of String, String), _
                   ByVal proxy As ProxyFactory.ProxySettings)

        Initiate(protocolName, rootDirectory, _
                 printerIp, vendorList, _
                 "", "", proxy, vendorUrls)

    End Sub

    ''' <summary>Constructor for when HTTP and valid URLs are used instead of FTP and directories.</summary>
    ''' <param name="protocolName">Protocol used to access the printers: FTP, HTTP</param>
    ''' <param name="rootDirectory">Root directory where all the pfirmware.glf dirs reside.</param>
    ''' <param name="printerIp">IP address of printer to update.</param>
    ''' <param name="vendorList">List of all vendors that should be checked</param>
    ''' <param name="vendorUrls">The list or keys which will be urls to find the pfirmware.glf file</param>
    ''' <param name="ftpUserName">Username for FTP protocol</param>
    ''' <param name="ftpPassword">Password for FTP protocol</param>
    ''' <param name="proxy">Proxy server information for HTTP</param>
    Public Sub New(ByVal protocolName As String, _
                   ByVal rootDirectory As String, ByVal printerIp As IPAddress, _
                   ByVal vendorList As Dictionary(Of String, String), ByVal vendorUrls As Dictionary(Of String, String), _
                   ByVal ftpUserName As String, ByVal ftpPassword As String, ByVal proxy As ProxyFactory.ProxySettings)

        Initiate(protocolName, rootDirectory, _
                 printerIp, vendorList, _
                 ftpUserName, ftpPassword, proxy, vendorUrls)

    End Sub

    ''' <summary>Does the work for the New methods.</summary>
    ''' <param name="protocolName">Protocol used to access the printers: FTP, HTTP</param>
    ''' <param name="rootDirectory">Root directory where all the pfirmware.glf dirs reside.</param>
    ''' <param name="printerIp">IP address of printer to update.</param>
    ''' <param name="vendorList">List of all vendors that should be checked</param>
    ''' <param name="ftpUserName">Username for FTP protocol</param>
    ''' <param name="ftpPassword">Password for FTP protocol</param>
    ''' <param name="proxy">Proxy server information for HTTP</param>
    ''' <param name="vendorUrls">List of key by vendors and value by HTTP urls to the pfirmware.glf url for that vendor</param>
    Private Sub Initiate(ByVal protocolName As String, _
                         ByVal rootDirectory As String, ByVal printerIp As IPAddress, _
                         ByVal vendorList As Dictionary(Of String, String), ByVal ftpUserName As String, _
                         ByVal ftpPassword As String, ByVal proxy As ProxyFactory.ProxySettings, _
                         Optional ByVal vendorUrls As Dictionary(Of String, String) = Nothing)

        proxySettings = proxy

        protocol = protocolName
        If (protocol = "http") Then
            protocol = "HTTP"
        End If
        vendorDirectory = rootDirectory
        vendors = vendorList
        printerAddress = printerIp

        userName = ftpUserName
        password = ftpPassword

        Dim useDefaults As Boolean = True

        If Not IsNothing(vendorUrls) Then

            For Each entry As KeyValuePair(Of String, String) In vendorUrls
                If Not String.IsNullOrEmpty(entry.Key.Trim) Then
                    useDefaults = False
                    Exit For
                End If
            Next entry

        End If

        If useDefaults Then
            ValidateGlfUrl()
            Return
        End If

        For Each entry As KeyValuePair(Of String, String) In vendorUrls
            If Not String.IsNullOrEmpty(entry.Key.Trim) Then
                Try
                    ' Each vendor's file keeps its own name in a folder of its own, and is
                    ' downloaded each time, so no vendor or later update gets an older file.
                    Dim vendorFolder As String = AppPaths.GetDataDirectory() + "\" + entry.Key.Trim() + "\"
                    Dim localPath As String = vendorFolder + IO.Path.GetFileName(entry.Value.Trim())
                    downloadedFiles.Add(entry.Key.Trim(), localPath)
                    If Not IO.Directory.Exists(vendorFolder) Then
                        System.IO.Directory.CreateDirectory(vendorFolder)
                    End If

                    Dim web As New System.Net.WebClient()
                    web.Proxy = ProxyFactory.GetWebProxy(entry.Value.Trim(), proxySettings)
                    web.DownloadFile(entry.Value.Trim(), localPath)

                Catch ex As Exception
                    logger.LogError(ResourceStrings.GetResourceString(334), New Object() {entry.Value.Trim()})
                End Try
            End If
        Next entry

    End Sub

    ''' <summary>Sends the downloaded pfirmware.glf file data to the printer filesystem.</summary>
    ''' <param name="filePath">Path to the pfirmware.glf file to use for the update.</param>
    ''' <returns>One of the UpdateResult values indicating the result of the operation.</returns>
    Private Function SendFileToPrinter(ByVal filePath As String) As UpdateResult

        Dim glfStream As FileStream = Nothing
        Dim printerSocket As Socket = Nothing
        Try
            Dim bytesRead As Integer
            glfStream = New FileStream(filePath, FileMode.Open, FileAccess.Read)
            Dim dataLength As Int64 = glfStream.Length

            ' Now start sending the data...
            Dim totalSent As Int64 = 0
            Dim printerEndPoint As New IPEndPoint(printerAddress, 9100)
            printerSocket = New Socket(printerAddress.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            printerSocket.SendTimeout = 600000
            printerSocket.Connect(printerEndPoint)

            ' Send the file to the jetdirect card to process...
            Dim buffer As Byte() = New Byte(2048) {}
            While AssignAndReturn(bytesRead, glfStream.Read(buffer, 0, 2048)) > 0
                Dim bytesSent As Integer
                bytesSent = printerSocket.Send(buffer, bytesRead, SocketFlags.None)
                If bytesSent <> bytesRead Then
                    Throw New Exception(ResourceStrings.GetResourceString(776))
                End If

                totalSent += bytesRead

            End While

            printerSocket.Shutdown(SocketShutdown.Send)
            Dim receiveBuffer(256) As Byte
            Dim received As Integer
            Do
                received = printerSocket.Receive(receiveBuffer)
            Loop While received > 0
            Return UpdateResult.Success
        Catch
        Finally
            If printerSocket IsNot Nothing Then
                printerSocket.Close()
            End If
            If glfStream IsNot Nothing Then
                glfStream.Close()
            End If
        End Try
        Return UpdateResult.Failure

    End Function

    ''' <summary>Sends the downloaded pfirmware.glf file data to the printer filesystem.</summary>
    ''' <param name="filePath">Path to the pfirmware.glf file to use for the update.</param>
    ''' <returns>One of the UpdateResult values indicating the result of the operation.</returns>
    ''' <remarks>Handles both the HTTP and FTP protocol settings</remarks>
    Private Function UploadFileToPrinter(ByVal filePath As String) As UpdateResult

        Try
            Dim uploadUrl As String = "ftp://" + printerAddress.ToString + ":21"

            Dim isPassive As Boolean = True

            If (protocol.Trim().ToUpper() = "FTP") Then

                'Determine return path folder (../port1/) before stripping out file name
                If (filePath.ToUpper().Trim().EndsWith("SIMM")) Then
                    uploadUrl += "/port1/" + IO.Path.GetFileName(filePath.Trim())
                    isPassive = False
                Else
                    uploadUrl += "/" + IO.Path.GetFileName(filePath.Trim())
                End If

            ElseIf (protocol.Trim().ToUpper() = "HTTP") Then

                uploadUrl += "/" + IO.Path.GetFileName(filePath.Trim())
            End If

            Dim ftpwr As FtpWebRequest = CType(Net.WebRequest.Create(uploadUrl), FtpWebRequest)

            If (protocol.Trim().ToUpper() = "FTP") Then
                If (userName.Trim() = "") Then
                    userName = "anonymous"
                End If

                If (password.Trim() = "") Then
                    password = "anonymous"
                End If
            End If

            ftpwr.Credentials = New NetworkCredential(userName, password)
            ftpwr.UseBinary = True
            ftpwr.UsePassive = isPassive
            ftpwr.Method = WebRequestMethods.Ftp.UploadFile

            Dim br As BinaryReader = New BinaryReader(New FileStream(filePath.Trim(), FileMode.Open))
            Dim bs() As Byte
            With br
                bs = .ReadBytes(CInt(.BaseStream.Length))
            End With

            br.Close()

            Dim reqStream As Stream = ftpwr.GetRequestStream()
            reqStream.Write(bs, 0, bs.Length)
            reqStream.Close()

            Dim response As FtpWebResponse = CType(ftpwr.GetResponse(), FtpWebResponse)

            If response.StatusCode = FtpStatusCode.ClosingData Or response.StatusCode = FtpStatusCode.CommandOK Or response.StatusCode = FtpStatusCode.FileActionOK Then
                'UpdateFile Should be complete
                Return UpdateResult.Success
            Else
                Return UpdateResult.Failure
            End If

        Catch
            Return UpdateResult.Failure
        End Try

    End Function

    ''' <summary>Utility method that makes the evaluation a function (thus inlined) and clears the warning.</summary>
    ''' <param name="target">The variable whose value we want to set and evaluate at the same time.  It is passed by reference, so it will be set.</param>
    ''' <param name="value">The integer value </param>
    ''' <returns>The new value of the variable passed in as byref.</returns>
    Private Function AssignAndReturn(ByRef target As Integer, ByVal value As Integer) As Integer
        target = value
        Return target
    End Function

    ''' <summary>Returns an array of results regarding the update of firmware for each printer.</summary>
    Public Function GetResults() As UpdateResult()

        Try

            Dim results(downloadedFiles.Count - 1) As ItemResult
            Dim i As Integer = 0
            For Each entry As KeyValuePair(Of String, String) In downloadedFiles
                Try
                    Select Case protocol.Trim().ToUpper()
                        Case "FTP"
                            If entry.Key.ToUpper().Trim = "LEXMARK" Or entry.Key.ToUpper().Trim = "QMS" Then
                                results(i) = SendFileToPrinter(entry.Value.Trim)
                            ElseIf entry.Key.ToUpper().Trim = "HP" Then
                                results(i) = UploadFileToPrinter(entry.Value)
                            Else
                                results(i) = ItemResult.Skipped
                            End If
                        Case "FTP", "HTTP"
                            If entry.Key.ToUpper().Trim = "HP" Then
                                results(i) = UploadFileToPrinter(entry.Value)
                            Else
                                results(i) = ItemResult.Skipped
                            End If
                        Case Else
                            results(i) = ItemResult.Failure
                    End Select
                Catch
                    results(i) = ItemResult.Failure
                End Try
                i = i + 1
            Next entry

            Return CType(results, UpdateResult())

        Catch

            Dim results(0) As ItemResult
            results(0) = ItemResult.[Error]
            Return CType(results, UpdateResult())

        End Try

    End Function

End Class
#End Region
