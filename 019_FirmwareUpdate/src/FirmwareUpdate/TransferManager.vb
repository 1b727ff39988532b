' Collects pending transmission files from an application-data directory, uploads them one at a
' time to a web service, and then moves, deletes or keeps each file according to the service's
' reply. The constructor builds the file list, the proxy settings and the service client, and it
' probes once whether the server accepts detailed uploads. That probe decides whether each upload
' and the pending-count report use the serialized detailed call or the plain byte-stream call.
' Shared methods pull and push encrypted configuration through a configuration client, and they
' share a flag so the "unsupported" notice is logged once per process.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Services.Protocols
Imports DalmeBex.Common.DCAResponse
Imports DalmeBex.DCA
Imports DalmeBex.Common

Namespace FirmwareUpdate
Public Class TransferManager

    Private ReadOnly proxySettings As ProxyBuilder.ProxySettings
    ''' <summary>
    ''' Snapshot of matching files taken in the constructor and never refreshed, so files that
    ''' arrive later wait for a new instance.
    ''' </summary>
    Private ReadOnly filePaths() As String
    Private ReadOnly transmitDir As String
    Private ReadOnly retransmitDir As String
    Private ReadOnly machineId As String
    Private ReadOnly webSvc As PFE_WS.PFE_WS
    ''' <summary>
    ''' UploadPendingFiles compares result messages against this exact text to recognise a file that
    ''' could not be read, so the text acts as a marker as well as a log message.
    ''' </summary>
    Private Const fileReadErrorMessage As String = "The transmission file was in use at the time the read was attempted. The file will be transmitted during the next transmission attempt."
    Private ReadOnly canUploadDetailed As Boolean
    Private Const detailedUploadUnsupported As String = "The PFE server doesn't appear to support remote scan configuration. PFE 3.6.0 or higher is required. This message will not be logged again."
    Private Shared ReadOnly log As Logger = New Logger(ResourceStrings.GetResourceString(923), ResourceStrings.GetResourceString(978))
    Private Shared ReadOnly UserAgent As String = FileDownloader.GetUserAgent()
    ''' <summary>
    ''' Shared by every instance and by both configuration methods, so after either one logs the
    ''' unsupported notice, neither logs it again for the life of the process.
    ''' </summary>
    Private Shared unsupportedLogged As Object = False

    ''' <summary>
    ''' The machine id is computed outside the Try, so a failure there reaches the caller. A failure
    ''' inside the Try leaves every later field at its default, and the handler only makes sure
    ''' filePaths is an empty array, so the count and upload loops still see zero files.
    ''' </summary>
    Public Sub New(ByRef settings As DCASettings)
        Me.machineId = New Utilities.HardwareFingerprint().SerialHash

        Try
            Dim files As New Generic.List(Of String)
            Me.transmitDir = AppPaths.GetAppDataSubDir() & ResourceStrings.GetResourceString(3407)
            Me.retransmitDir = AppPaths.GetAppDataSubDir() & ResourceStrings.GetResourceString(3432)

            If Directory.Exists(Me.transmitDir) Then
                For Each file As String In Directory.GetFiles(Me.transmitDir)
                    ' The suffix test runs on an upper-cased, trimmed copy of the path, while the
                    ' untouched path is what gets stored.
                    With file.ToUpper.Trim
                        If .EndsWith(ResourceStrings.GetResourceString(3461)) Or _
                                .EndsWith(ResourceStrings.GetResourceString(3470)) Or _
                                .EndsWith(ResourceStrings.GetResourceString(3479)) Or _
                                .EndsWith(ResourceStrings.GetResourceString(3488)) Or _
                                .EndsWith(ResourceStrings.GetResourceString(3497)) Then
                            files.Add(file)
                        End If
                    End With
                Next
            End If

            Me.filePaths = files.ToArray
            Me.proxySettings = settings.ProxySettings()
            Me.webSvc = New ConfigServiceClient(settings)
            ' This must run after webSvc is assigned, because the probe reads the client's Url and
            ' Timeout.
            Me.canUploadDetailed = SupportsDetailedUpload()
        Catch ex As Exception
            log.Error("The pending transmission files could not be prepared.", ex)
            If Me.filePaths Is Nothing Then
                Me.filePaths = New String() {}
            End If
        End Try
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Returns one entry per attempted file, keyed by path. Entries never reached because the loop
    ''' stopped early keep a Nothing value. Entries for files that could not be read are removed
    ''' entirely.
    ''' </summary>
    Public Function UploadPendingFiles(Optional ByVal deleteIfNotFound As Boolean = False) As Dictionary(Of String, TransferResult)
        Dim files As Dictionary(Of String, TransferResult) = _
            CreateFileDictionary(deleteIfNotFound)
        Try
            ' Each upload tells the server how many files follow it. For example, with three files
            ' the values sent are 2, 1 and 0.
            Dim remainingCount As Integer = files.Count - 1
            ' The loop runs over a copy because its body overwrites and removes entries in files,
            ' which would break enumeration of the dictionary itself.
            For Each entry As KeyValuePair(Of String, TransferResult) In New Dictionary(Of String, TransferResult)(files)
                files(entry.Key) = UploadFile(entry.Key, remainingCount)

                With files(entry.Key)
                    ' OK moves a data file to the retransmit directory, or deletes a configuration
                    ' copy. Error and NotSupported delete the file. Retry keeps data files for the
                    ' next run, but deletes configuration copies.
                    Select Case .Status
                        Case DCAResponse.TransferResultStatus.OK
                            RetransmitFile(entry.Key)
                        Case DCAResponse.TransferResultStatus.[Error], _
                                DCAResponse.TransferResultStatus.NotSupported
                            File.Delete(entry.Key)
                        Case DCAResponse.TransferResultStatus.Retry
                            If entry.Key.EndsWith(ResourceStrings.GetResourceString(995)) Then
                                'delete the re-generatable config file so it will be
                                'regenerated the next time it's accessed
                                File.Delete(entry.Key)
                            End If
                    End Select

                    ' A read failure is dropped from the results and the loop goes on. Any other
                    ' result is logged, with the path substituted as format argument {0}, and any
                    ' non-OK result stops the remaining uploads.
                    If Not .Message = fileReadErrorMessage Then
                        log.Log(CInt(IIf(.Status = DCAResponse.TransferResultStatus.OK, _
                                         Logger.LogLevel.Important, Logger.LogLevel.Unimportant)), _
                                              String.Format( _
                                                  .Message & ResourceStrings.GetResourceString(1276), entry.Key))
                        If .Status <> DCAResponse.TransferResultStatus.OK Then
                            Exit For
                        End If
                    Else
                        files.Remove(entry.Key)
                    End If

                    remainingCount -= 1
                End With
            Next
        Catch ex As Exception
            ' An exception ends the loop, and the partly filled dictionary is still returned.
            log.Error(ResourceStrings.GetResourceString(1289), ex)
        End Try
        Return files
    End Function

    ''' <summary>
    ''' Sends a transmission with no file name and no content, carrying only the number of pending
    ''' files. When detailed upload is unsupported, nothing is sent and the default Retry result is
    ''' returned.
    ''' </summary>
    Public Function ReportPendingCount() As TransferResult
        Dim status As New TransferResult(DCAResponse.TransferResultStatus.Retry)
        Try
            If Me.canUploadDetailed Then
                Dim response As String = _
                    Me.webSvc.DetailedUpload(DCATransmission.Serialize( _
                    New DCATransmission(Me.machineId, New ClientInfo().Version, Nothing, _
                    CStr(Me.filePaths.Length), Nothing)))
                Dim deserializedResponse As DCAResponse = _
                    DCAResponse.Deserialize(response)
                status.Status = deserializedResponse.statusEnum
                status.Message = String.Format(deserializedResponse.message)
                log.Log(CInt(IIf(status.Status = DCAResponse.TransferResultStatus.OK, _
                                 Logger.LogLevel.Important, Logger.LogLevel.Unimportant)), _
                                       status.Message)
            End If
        Catch ex As Exception
            log.Error(ResourceStrings.GetResourceString(1366), ex)
            status.Message = String.Format(ResourceStrings.GetResourceString(1445), ex.Message)
        End Try
        Return status
    End Function

    ''' <summary>
    ''' Returns True when scan ranges can be considered current: either the service had nothing new,
    ''' or a new configuration was imported, or the server plainly lacks remote configuration. A
    ''' missing local file, an empty or failed reply, and a rejected import all return False.
    ''' </summary>
    Public Shared Function SyncRemoteConfig() As Boolean
        Dim restart As Boolean = False
        Dim ranges_updated As Boolean = False

        Try
            Dim filename As String = _
                AppPaths.GetAppDataSubDir() & ResourceStrings.GetResourceString(1534)

            If Not File.Exists(filename) Then
                Throw New FileNotFoundException(ResourceStrings.GetResourceString(1565), filename)
            Else
                Dim settings As DCASettings = DCASettings.GetInstance
                Dim service As PFE_WS.PFE_WS = New ConfigServiceClient(settings)
                Dim localConfig As String = settings.GetEncryptedConfig

                Dim result As PFE_WS.WebResultOfString = _
                    service.GetConfig(settings.InstanceID, localConfig)

                If result Is Nothing Then
                    Throw New Exception("The configuration service returned no result.")
                ElseIf Not result.Success Then
                    Throw New Exception(String.Format(ResourceStrings.GetResourceString(1628), _
                                   result.ErrorCode, result.ErrorMessage))
                ElseIf result.Result Is Nothing Then
                    ' A successful reply with no result means the server holds nothing newer, so
                    ' no restart is needed.
                    log.Debug(ResourceStrings.GetResourceString(1772))
                    ranges_updated = True
                Else
                    log.Debug(ResourceStrings.GetResourceString(1873))

                    If settings.ImportEncryptedConfig(result.Result) Then
                        log.Info(ResourceStrings.GetResourceString(1948))

                        ' Both configurations are decrypted only when trace logging is on, which
                        ' avoids that work otherwise.
                        If log.BaseLogger.IsTraceEnabled Then
                            log.Trace(ResourceStrings.GetResourceString(2140), _
                                                 settings.DecryptConfigString(localConfig))

                            log.Trace(ResourceStrings.GetResourceString(2195), _
                                                 settings.DecryptConfigString(result.Result))
                        End If

                        ' The settings are committed here, and the service restart happens only
                        ' after the flag is set below, so the restarted service reads the
                        ' committed configuration.
                        DCASettings.Commit()
                        restart = True
                        ranges_updated = True
                    Else
                        Throw New Exception(ResourceStrings.GetResourceString(2262))
                    End If
                End If
            End If
        Catch expSOAPException As SoapException
            ' A SOAP fault with this code means the server answered but offers no remote
            ' configuration. It counts as up to date so that scan ranges are not deferred.
            If expSOAPException.Code.Name.ToUpper = ResourceStrings.GetResourceString(2365) Then
                'server is running, but didn't returned remote cnofiguration
                'this may be because remote configuration isn't supported on the server 
                If Not unsupportedLogged Then
                    log.Info(detailedUploadUnsupported)
                    log.Warn(ResourceStrings.GetResourceString(2658), expSOAPException)
                    unsupportedLogged = True
                End If

                ranges_updated = True
            Else
                log.Error(ResourceStrings.GetResourceString(2697), expSOAPException)
            End If
        Catch ex As Exception
            log.Error(ResourceStrings.GetResourceString(2776), ex)
        End Try

        ' This runs on every path, failures included, so any False result defers scan ranges.
        DCASettings.DeferScanRanges = Not ranges_updated

        If ranges_updated Then
            If restart Then
                DCASettings.RestartService()
            End If
        End If

        Return ranges_updated
    End Function

    ''' <summary>
    ''' Uploads the local encrypted configuration under this instance's ID. Errors are only logged,
    ''' and the unsupported-server fault gets the same log-once handling as SyncRemoteConfig.
    ''' </summary>
    Public Shared Sub PushConfig()
        Try
            log.Info(ResourceStrings.GetResourceString(2935))
            Dim settings As DCASettings = DCASettings.GetInstance()
            Dim service As PFE_WS.PFE_WS = New ConfigServiceClient(settings)
            Dim result As PFE_WS.WebResultOfBoolean = _
                service.SaveConfig(settings.InstanceID, _
                settings.GetEncryptedConfig)

            If result.Success Then
                log.Info(ResourceStrings.GetResourceString(2988))
            Else
                Throw New ApplicationException( _
                    String.Format(ResourceStrings.GetResourceString(3047), result.ErrorCode, result.ErrorMessage))
            End If

        Catch expSOAPException As SoapException
            If expSOAPException.Code.Name.ToUpper = ResourceStrings.GetResourceString(2365) Then
                If Not unsupportedLogged Then
                    log.Info(detailedUploadUnsupported)
                    log.Warn(ResourceStrings.GetResourceString(2658), expSOAPException)
                    unsupportedLogged = True
                End If
            Else
                log.Error(ResourceStrings.GetResourceString(3211), expSOAPException)
            End If
        Catch ex As Exception
            log.Error(ResourceStrings.GetResourceString(3292), ex)
        End Try
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' Values start as Nothing and are filled in by UploadPendingFiles as each file is tried.
    ''' </summary>
    Private Function CreateFileDictionary( _
        ByVal deleteIfNotFound As Boolean) _
        As Dictionary(Of String, TransferResult)

        Dim files As New Dictionary(Of String, TransferResult)
        Dim retransmitFile As String

        If deleteIfNotFound Then
            ' The name includes the client version and a timestamp down to milliseconds, so copies
            ' made by separate calls get distinct names. The trailing suffix is what later marks
            ' the file as a regenerable configuration copy.
            retransmitFile = _
                AppPaths.GetAppDataSubDir() & ResourceStrings.GetResourceString(2851) & _
                New ClientInfo().Version & ResourceStrings.GetResourceString(2854) & _
                Now.ToString("yyyyMMddHHmmssfff") & ResourceStrings.GetResourceString(995)

            ' Overwrite is allowed, so a leftover file with the same name does not make the copy
            ' fail.
            File.Copy(AppPaths.GetAppDataSubDir() & ResourceStrings.GetResourceString(1534), _
                      retransmitFile, True)

            files.Add(retransmitFile, Nothing)
        End If

        For Each filePath As String In Me.filePaths
            files.Add(filePath, Nothing)
        Next

        Return files
    End Function

    ''' <summary>
    ''' Any failure leaves the result at Retry, so the file stays queued. An IOException gets the
    ''' marker message, and any other exception gets a formatted error message.
    ''' </summary>
    Private Function UploadFile(ByRef file As String, ByVal remainingCount As Integer) As TransferResult
        Dim status As New TransferResult(DCAResponse.TransferResultStatus.Retry)
        Try
            ' Opening with FileMode.Open uses read/write access and shares only reading. A file
            ' that is missing, or that another process holds open for writing, raises the
            ' IOException handled below.
            Dim reader As New BinaryReader(New FileStream(file, FileMode.Open))
            With reader
                Dim fileBytes As Byte() = .ReadBytes(CInt(.BaseStream.Length))
                reader.Close()

                ' The detailed path sends the file's content as UTF-8 text, together with its name
                ' and the remaining count, and takes the status and message from the server's
                ' reply. The other path only learns success or failure and falls back to the
                ' default messages.
                If Me.canUploadDetailed Then
                    Dim response As String = _
                        Me.webSvc.DetailedUpload( _
                             DCATransmission.Serialize(New DCATransmission( _
                             Me.machineId, New ClientInfo().Version, Path.GetFileName(file), _
                             CStr(remainingCount), System.Text.Encoding.UTF8.GetString(fileBytes))))
                    Dim deserializedResponse As DCAResponse = _
                        DCAResponse.Deserialize(response)

                    status.Status = deserializedResponse.statusEnum
                    status.Message = String.Format(deserializedResponse.message)
                Else
                    If Me.webSvc.UploadByteStreamDCA4(file, fileBytes, New ClientInfo().Version) Then
                        status = New TransferResult(DCAResponse.TransferResultStatus.OK)
                    Else
                        status = New TransferResult(DCAResponse.TransferResultStatus.Retry)
                    End If
                End If
            End With
        Catch ex As IOException
            log.Debug(fileReadErrorMessage, ex)
            status.Message = fileReadErrorMessage

        Catch ex As Exception
            log.Error(ResourceStrings.GetResourceString(1366), ex)
            status.Message = String.Format(ResourceStrings.GetResourceString(1445), ex.Message)

        End Try
        Return status
    End Function

    ''' <summary>
    ''' Data files are moved to the same relative name under the retransmit directory by swapping
    ''' the directory prefix, and configuration copies are simply deleted. Returns False on any
    ''' failure without raising an error.
    ''' </summary>
    Private Function RetransmitFile(ByVal filePath As String) As Boolean
        Try
            If Not filePath.EndsWith(ResourceStrings.GetResourceString(995)) Then
                Dim retransmitPath As String = _
                    filePath.Replace(Me.transmitDir, Me.retransmitDir)

                If Not Directory.Exists(Me.retransmitDir) Then
                    Directory.CreateDirectory(Me.retransmitDir)
                End If

                ' File.Move throws if the destination already exists, so an older copy is removed
                ' first.
                If File.Exists(retransmitPath) Then
                    File.Delete(retransmitPath)
                End If

                File.Move(filePath, retransmitPath)
            Else
                File.Delete(filePath)
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches the service URL plus a suffix, using the same user agent, proxy and timeout as
    ''' uploads. Returns True only when the body contains the expected marker text. Any network or
    ''' parse error yields False, which selects the byte-stream upload.
    ''' </summary>
    Private Function SupportsDetailedUpload() As Boolean
        Try
            Dim request = DirectCast(WebRequest.Create(Me.webSvc.Url & ResourceStrings.GetResourceString(2857)), HttpWebRequest)
            request.UserAgent = UserAgent
            request.Proxy = ProxyBuilder.GetWebProxy(Me.webSvc.Url, Me.proxySettings)
            request.Timeout = Me.webSvc.Timeout

            Dim response = DirectCast(request.GetResponse, HttpWebResponse)
            Dim streamRead As Stream = response.GetResponseStream
            Dim sStreamReader As New StreamReader(streamRead, System.Text.Encoding.UTF8)
            Dim output As String = sStreamReader.ReadToEnd
            response.Close()
            sStreamReader.Close()

            If Not String.IsNullOrEmpty(output) Then
                If output.Contains(ResourceStrings.GetResourceString(2868)) Then
                    Return True
                End If
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Fields default to OK with no message, which is what the parameterless constructor leaves in
    ''' place.
    ''' </summary>
    Public Class TransferResult
        Public Status As DCAResponse.TransferResultStatus = DCAResponse.TransferResultStatus.OK
        Public Message As String = Nothing

        Public Sub New(ByVal resultStatus As DCAResponse.TransferResultStatus, ByVal resultMessage As String)
            Me.Status = resultStatus
            Me.Message = resultMessage
        End Sub

        ''' <summary>
        ''' Picks a default message for each of the four known statuses. Any other status value
        ''' leaves Message as Nothing.
        ''' </summary>
        Public Sub New(ByVal resultStatus As DCAResponse.TransferResultStatus)
            Me.Status = resultStatus
            Select Case True
                Case Me.Status = DCAResponse.TransferResultStatus.OK
                    Me.Message = ResourceStrings.GetResourceString(3506)
                Case Me.Status = DCAResponse.TransferResultStatus.Retry
                    Me.Message = ResourceStrings.GetResourceString(3593)
                Case Me.Status = DCAResponse.TransferResultStatus.[Error]
                    Me.Message = ResourceStrings.GetResourceString(3749)
                Case Me.Status = DCAResponse.TransferResultStatus.NotSupported
                    Me.Message = ResourceStrings.GetResourceString(3893)
            End Select
        End Sub

        Public Sub New()
        End Sub
    End Class

End Class
End Namespace
