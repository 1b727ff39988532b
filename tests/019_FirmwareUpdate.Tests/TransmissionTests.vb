Imports System.IO
Imports System.Xml.Serialization
Imports DalmeBex.Common
Imports DalmeBex.DCA
Imports FirmwareUpdate

Public Class TransmissionTests

    ''' <summary>
    ''' Sends the queue in a domain of its own whose base folder holds the queue folder: the
    ''' transmit folder is found from the program's folder.
    ''' </summary>
    Public Class QueueUpload
        Inherits MarshalByRefObject

        Public Function Upload(ByVal serverUrl As String) As String()
            Dim settings As DCASettings = DCASettings.GetInstance()
            settings.WebServiceURL = serverUrl
            Return New TransferManager(settings).UploadPendingFiles().Select(
                Function(sent) Path.GetFileName(sent.Key) & "=" & If(sent.Value Is Nothing, "", sent.Value.Status.ToString())).ToArray()
        End Function
    End Class

    ''' <summary>
    ''' Each queued file goes to the server with its text and the count still waiting; the
    ''' server's answer decides: OK and Error take the file out of the queue, and Retry ends the
    ''' batch, so the files after it are not tried and stay queued.
    ''' </summary>
    <Fact>
    Public Sub QueueFollowsTheServersAnswers()
        Dim programDir As String = Path.Combine(Path.GetTempPath(), "transmit" & Guid.NewGuid().ToString("N"))
        Dim queue As String = Path.Combine(programDir, "data_queue")
        Directory.CreateDirectory(queue)
        For Each name As String In {"a-ok.pfd", "b-error.pfd", "c-retry.pfd", "d-ok.pfd"}
            File.WriteAllText(Path.Combine(queue, name), "scan " & name)
        Next
        Dim sent As New List(Of DCATransmission)
        Using server As New SoapStandIn(
            Function(operation)
                Dim transmission As DCATransmission = CType(New XmlSerializer(GetType(DCATransmission)).Deserialize(New StringReader(operation.Value)), DCATransmission)
                sent.Add(transmission)
                Dim answer As New DCAResponse() With {.message = "answer {0}"}
                answer.statusEnum = If(transmission.FileName.Contains("error"), DCAResponse.TransferResultStatus.Error,
                                    If(transmission.FileName.Contains("retry"), DCAResponse.TransferResultStatus.Retry, DCAResponse.TransferResultStatus.OK))
                Dim writer As New StringWriter()
                Dim serializer As New XmlSerializer(GetType(DCAResponse))
                serializer.Serialize(writer, answer)
                Return SoapStandIn.Text(writer.ToString())
            End Function)

            Dim domain As AppDomain = AppDomain.CreateDomain("queue", Nothing, New AppDomainSetup() With {.ApplicationBase = programDir})
            Dim results As String()
            Try
                Dim runner As QueueUpload = CType(domain.CreateInstanceFromAndUnwrap(GetType(QueueUpload).Assembly.Location, GetType(QueueUpload).FullName), QueueUpload)
                results = runner.Upload(server.Url & "Main.asmx")
            Finally
                AppDomain.Unload(domain)
            End Try

            Dim tried As Integer = Array.FindIndex(results, Function(r) r.EndsWith("=Retry")) + 1
            Assert.True(tried > 0)
            For i As Integer = 0 To results.Length - 1
                Dim name As String = results(i).Split("="c)(0)
                If i < tried Then
                    Assert.Equal(If(name.Contains("error"), "Error", If(name.Contains("retry"), "Retry", "OK")), results(i).Split("="c)(1))
                    Assert.Equal("scan " & name, sent(i).Contents)
                    Assert.Equal(CStr(results.Length - 1 - i), sent(i).RemainingFiles)
                    If Not name.Contains("retry") Then Assert.False(File.Exists(Path.Combine(queue, name)))
                Else
                    Assert.Equal(name & "=", results(i))
                    Assert.True(File.Exists(Path.Combine(queue, name)))
                End If
            Next
            Assert.Equal(tried, sent.Count)
        End Using
    End Sub

End Class
