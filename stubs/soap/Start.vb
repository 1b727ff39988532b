' Stand-in for the agent's server (PFE) and its licence server: serves on 127.0.0.1:PORT the
' services the agent calls beside its WebServiceURL (http://127.0.0.1:PORT/PFE_WS/Main.asmx):
' Main.asmx (PFE_WS), DCASemaphore.asmx and DCAActivation.asmx, through SoapStandIn. It holds no
' data: a GET gets a page; an uploaded scan file (DetailedUpload, UploadByteStreamDCA4) is taken
' and kept in "uploads" beside this program; every activation service request (activation,
' deactivation, confirmation) is refused; every other operation gets an empty result, which its
' caller takes as nothing from the server (GetConfig, SaveConfig, FindUpdates and UpgradeToPulse
' as not successful, a semaphore Process answer as no package). Each request is printed.
Imports System.IO
Imports System.Xml.Serialization
Imports DalmeBex.Common
Imports DalmeBex.Common.Communication.Activation.WebService
Imports DalmeBex.Common.Communication.WebService

Public Module Start

    Private ReadOnly Uploads As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "uploads")

    Public Function Main(ByVal args As String()) As Integer
        Dim port As Integer
        If args.Length <> 1 OrElse Not Integer.TryParse(args(0), port) OrElse port < 1 OrElse port > 65535 Then
            Console.Error.WriteLine("usage: mono SoapStandIn.exe PORT")
            Return 2
        End If
        Dim server As New SoapStandIn(port, AddressOf Answer)
        server.Report = Sub(line) Console.WriteLine(Now.ToString("HH:mm:ss") & " " & line)
        Console.WriteLine("Server stand-in at " & server.Url & "Main.asmx (uploads kept in " & Uploads & ")")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function

    Private Function Answer(ByVal page As String, ByVal operation As XElement) As String
        If page.Equals("DCAActivation.asmx", StringComparison.OrdinalIgnoreCase) Then Return Refusal()
        Select Case operation.Name.LocalName
            Case "DetailedUpload"
                Dim transmission As DCATransmission = CType(New XmlSerializer(GetType(DCATransmission)).Deserialize(New StringReader(operation.Value)), DCATransmission)
                If String.IsNullOrEmpty(transmission.FileName) Then
                    Console.WriteLine("  " & transmission.RemainingFiles & " file(s) waiting")
                Else
                    Keep(transmission.FileName, Text.Encoding.UTF8.GetBytes(If(transmission.Contents, "")))
                End If
                Dim writer As New StringWriter()
                Call New XmlSerializer(GetType(DCAResponse)).Serialize(writer, New DCAResponse() With {.statusEnum = DCAResponse.TransferResultStatus.OK, .message = "Kept by the server stand-in."})
                Return SoapStandIn.Text(writer.ToString())
            Case "UploadByteStreamDCA4"
                Dim values As XElement() = operation.Elements().ToArray()
                Keep(values(0).Value, Convert.FromBase64String(values(1).Value))
                Return "true"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>Keeps an uploaded file in the uploads folder under its own name (without its folders).</summary>
    Private Sub Keep(ByVal name As String, ByVal contents As Byte())
        name = Path.GetFileName(name.Replace("\"c, "/"c))
        If name.Trim("."c, " "c) = "" Then name = "upload" & Now.ToString("yyyyMMddHHmmssfff")
        Directory.CreateDirectory(Uploads)
        Dim kept As String = Path.Combine(Uploads, name)
        File.WriteAllBytes(kept, contents)
        Console.WriteLine("  kept " & kept & " (" & contents.Length & " bytes)")
    End Sub

    ''' <summary>
    ''' The licence server's refusal of any request (activation, deactivation, confirmation), as
    ''' its callers read it: Succeeded False, Result UnDefinedPIN (this server knows no PIN).
    ''' </summary>
    Private Function Refusal() As String
        Console.WriteLine("  refused")
        Return SoapStandIn.Text(New ActivationResponse() With {.Succeeded = False, .Result = WebServiceResultCodeEnum.UnDefinedPIN}.SerializeToXml())
    End Function

End Module
