Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Agent.Activation

Public Class FirmwareUpdateTests

    ''' <summary>
    ''' An HP firmware file is downloaded, though an older file of its name lies in the data folder,
    ''' and uploaded over FTP (port 21) to the printer, here an FTP responder on this machine that
    ''' keeps the file it is sent. Another vendor's file of the same name is kept apart, and that
    ''' vendor, which has no way to this printer, is skipped.
    ''' </summary>
    <Fact>
    Public Sub HpFirmwareIsUploadedOverFtp()
        Dim firmware As Byte() = {1, 2, 3, 4, 5}
        File.WriteAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "firmware.glf"), {9, 9})
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim web As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Dim server As New HttpListener()
        server.Prefixes.Add(web)
        server.Start()
        Dim files As New Thread(Sub()
                                    Try
                                        While server.IsListening
                                            Dim context As HttpListenerContext = server.GetContext()
                                            Dim body As Byte() = If(context.Request.Url.AbsolutePath.StartsWith("/hp/"), firmware, New Byte() {7, 7, 7})
                                            context.Response.OutputStream.Write(body, 0, body.Length)
                                            context.Response.Close()
                                        End While
                                    Catch
                                    End Try
                                End Sub) With {.IsBackground = True}
        files.Start()
        Dim received As New MemoryStream()
        Dim listener As New TcpListener(IPAddress.Loopback, 21)
        listener.Start()
        Dim printer As New Thread(Sub() ServeOneUpload(listener, received)) With {.IsBackground = True}
        printer.Start()
        Try
            Dim updater As New PrinterFirmwareUpdater("FTP", "", IPAddress.Loopback, New Dictionary(Of String, String) From {{"HP", ""}},
                New Dictionary(Of String, String) From {{"HP", web & "hp/firmware.glf"}, {"XEROX", web & "xerox/firmware.glf"}}, Nothing)
            Assert.Equal({PrinterFirmwareUpdater.UpdateResult.Success, PrinterFirmwareUpdater.UpdateResult.Skipped}, updater.GetResults())
            Assert.True(printer.Join(5000))
            Assert.Equal(firmware, received.ToArray())
        Finally
            listener.Stop()
            server.Stop()
        End Try
    End Sub

    ''' <summary>Answers one FTP session: log-in, passive mode and one STOR, whose data it keeps.</summary>
    Private Shared Sub ServeOneUpload(ByVal listener As TcpListener, ByVal received As Stream)
        Try
            Using control As TcpClient = listener.AcceptTcpClient(), reader As New StreamReader(control.GetStream()), writer As New StreamWriter(control.GetStream())
                writer.AutoFlush = True
                writer.Write("220 ready" & vbCrLf)
                Dim data As TcpListener = Nothing
                Do
                    Dim line As String = reader.ReadLine()
                    If line Is Nothing Then Exit Do
                    Dim command As String = line.Split(" "c)(0).ToUpperInvariant()
                    Select Case command
                        Case "USER" : writer.Write("331 password" & vbCrLf)
                        Case "PASS" : writer.Write("230 logged in" & vbCrLf)
                        Case "PWD" : writer.Write("257 ""/""" & vbCrLf)
                        Case "PASV"
                            data = New TcpListener(IPAddress.Loopback, 0)
                            data.Start()
                            Dim port As Integer = CType(data.LocalEndpoint, IPEndPoint).Port
                            writer.Write(String.Format("227 passive (127,0,0,1,{0},{1})", port \ 256, port Mod 256) & vbCrLf)
                        Case "STOR"
                            writer.Write("150 sending" & vbCrLf)
                            Using upload As TcpClient = data.AcceptTcpClient()
                                upload.GetStream().CopyTo(received)
                            End Using
                            data.Stop()
                            writer.Write("226 stored" & vbCrLf)
                        Case "QUIT"
                            writer.Write("221 bye" & vbCrLf)
                            Exit Do
                        Case Else : writer.Write("200 ok" & vbCrLf)
                    End Select
                Loop
            End Using
        Catch ex As SocketException
            ' Stopped before an upload came.
        End Try
    End Sub

End Class
