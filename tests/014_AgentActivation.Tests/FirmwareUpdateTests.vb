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
        Dim source As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "firmware-source")
        Directory.CreateDirectory(Path.Combine(source, "hp"))
        Directory.CreateDirectory(Path.Combine(source, "xerox"))
        File.WriteAllBytes(Path.Combine(source, "hp", "firmware.glf"), firmware)
        File.WriteAllBytes(Path.Combine(source, "xerox", "firmware.glf"), {7, 7, 7})
        Dim received As New MemoryStream()
        Dim listener As New TcpListener(IPAddress.Loopback, 21)
        listener.Start()
        Dim printer As New Thread(Sub() ServeOneUpload(listener, received)) With {.IsBackground = True}
        printer.Start()
        Try
            Dim updater As New PrinterFirmwareUpdater("FTP", "", IPAddress.Loopback, New Dictionary(Of String, String) From {{"HP", ""}},
                New Dictionary(Of String, String) From {{"HP", New Uri(Path.Combine(source, "hp", "firmware.glf")).AbsoluteUri}, {"XEROX", New Uri(Path.Combine(source, "xerox", "firmware.glf")).AbsoluteUri}}, Nothing)
            Assert.Equal({PrinterFirmwareUpdater.UpdateResult.Success, PrinterFirmwareUpdater.UpdateResult.Skipped}, updater.GetResults())
            Assert.True(printer.Join(5000))
            Assert.Equal(firmware, received.ToArray())
        Finally
            listener.Stop()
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
