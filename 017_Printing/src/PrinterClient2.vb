' Talks to a network printer on port 9100 by sending short text commands (?MODEL, ?SRVNO or PJL
' lines) and cutting fixed-position answers out of the reply. Each query method opens its own
' socket, turns the command into bytes one character at a time, sets a 5-second receive timeout,
' reads one reply of up to 512 bytes, drops zero bytes and slices the text at fixed offsets. On
' any failure a query returns 0 or an empty string instead of throwing. SendCommand reads until
' the printer goes quiet, OpenConnection hands back an open TcpClient, and two parsers pull supply
' values out of tagged text.
Imports System.Net
Imports System.Net.Sockets

Public Class PrinterClient2
    ''' <summary>
    ''' Port used for every TCP connection here and for the UDP status query.
    ''' </summary>
    Private Const PrinterPort As Short = 9100
    Private Const ShortTimeout As Short = 1500
    Private Shared Log As New Logger("Network.c.vb", "DCA")
    Public Function GetStatusCode(ByVal model As String, ByVal address As String) As Short
        ' A UDP datagram socket needs no connect step: one datagram goes out and one is read back.
        Dim clientSocket As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        Dim result As String = ""
        result = ""
        Try
            Dim index As Short
            Dim receiveBuffer(511) As Byte
            Dim sendBuffer() As Byte
            Dim response, command As String
            response = ""
            command = "?MODEL " & model & ControlChars.Cr
            ' Stores each character's Asc code as a byte and grows the array by one each pass, so
            ' a 10-character command becomes a buffer indexed 0 to 9.
            For index = 0 To Len(command) - 1
                ReDim Preserve sendBuffer(index)
                sendBuffer(index) = Asc(Mid(command, index + 1, 1))
            Next
            Dim printerEndPoint As New IPEndPoint(IPAddress.Parse(address), PrinterPort)
            Dim remoteEndPoint As EndPoint = printerEndPoint
            Dim bytesSent As Integer = clientSocket.SendTo(sendBuffer, printerEndPoint)
            ' The timeout must be set before ReceiveFrom so that a silent printer raises a
            ' SocketException after 5000 ms, which the Catch turns into 0.
            clientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 5000)
            Dim bytesReceived As Integer = clientSocket.ReceiveFrom(receiveBuffer, remoteEndPoint)
            ' Scans all 512 bytes and keeps each non-zero one. The buffer starts zeroed, so this
            ' collects the received bytes, and any zero byte inside the reply is skipped as well.
            For index = 0 To UBound(receiveBuffer)
                If receiveBuffer(index) <> &H0 Then response &= Chr(receiveBuffer(index))
            Next

            If response = "" Then
                result = ""
            Else
                ' Skips the first 20 characters and stops 3 before the end, so a 30-character
                ' reply yields characters 21 through 27. A reply shorter than 23 characters gives
                ' Mid a negative length, Mid throws, and the Catch returns 0.
                result = Mid(response, 21, Len(response) - 23)
            End If

            ' Val reads only the leading number of the slice, so an empty or non-numeric slice
            ' gives 0.
            GetStatusCode = Val(result)

        Catch x As Exception
            result = ""
            GetStatusCode = Val(result)
        End Try

        ' Runs after both the success path and the Catch path, because neither one leaves the
        ' function early.
        clientSocket.Close()
    End Function
    ''' <summary>
    ''' Same exchange as the status query, but over a connected TCP stream with the ?SRVNO command.
    ''' It returns the number as an Integer, or 0 on any failure.
    ''' </summary>
    Public Function GetPageCount(ByVal address As String) As Integer
        Dim clientSocket As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim result As Integer = 0

        Try
            Dim receiveBuffer(511) As Byte
            Dim index As Short

            Dim sendBuffer() As Byte

            Dim response, command As String

            response = ""
            command = "?SRVNO" & ControlChars.Cr

            For index = 0 To Len(command) - 1
                ReDim Preserve sendBuffer(index)
                sendBuffer(index) = Asc(Mid(command, index + 1, 1))
            Next

            Dim printerEndPoint As New Net.IPEndPoint(IPAddress.Parse(address), PrinterPort)
            clientSocket.Connect(printerEndPoint)
            Dim bytesSent As Integer = clientSocket.Send(sendBuffer)
            clientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 5000)
            Dim bytesReceived As Integer = clientSocket.Receive(receiveBuffer)
            For index = 0 To UBound(receiveBuffer)
                If receiveBuffer(index) <> &H0 Then response &= Chr(receiveBuffer(index))
            Next

            If response = "" Then
                result = 0
            Else
                ' Drops 21 leading and 3 trailing characters, so a 40-character reply passes
                ' characters 22 through 37 to Val. With fewer than 24 characters Mid throws and
                ' the Catch returns 0.
                result = Val(Mid(response, 22, Len(response) - 24))
            End If

            Return result

        Catch x As Exception
            result = 0
            Return result
        Finally
            ' Finally closes the socket after either Return, the one in Try and the one in Catch.
            clientSocket.Close()
        End Try

    End Function

    Public Function GetDeviceInfo(ByVal address As String) As String
        Dim clientSocket As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim result As String = ""

        Try
            Dim receiveBuffer(511) As Byte
            Dim index As Short
            Dim sendBuffer() As Byte
            Dim response, command As String
            response = ""
            ' Ends with a line feed, unlike the carriage return on the ?MODEL and ?SRVNO queries.
            command = "@PJL USTATUS MESSAGE" & ControlChars.Lf

            For index = 0 To Len(command) - 1
                ReDim Preserve sendBuffer(index)
                sendBuffer(index) = Asc(Mid(command, index + 1, 1))
            Next

            Dim printerEndPoint As New Net.IPEndPoint(IPAddress.Parse(address), PrinterPort)
            clientSocket.Connect(printerEndPoint)
            Dim bytesSent As Integer = clientSocket.Send(sendBuffer)
            clientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 5000)
            Dim bytesReceived As Integer = clientSocket.Receive(receiveBuffer)
            For index = 0 To UBound(receiveBuffer)
                If receiveBuffer(index) <> &H0 Then response &= Chr(receiveBuffer(index))
            Next

            If response = "" Then
                result = ""
            Else
                ' Drops 18 leading and 3 trailing characters of the reply.
                result = Mid(response, 19, Len(response) - 21)
                ' Carriage returns become spaces first so that lines stay separated. The loop then
                ' deletes the remaining control characters 0 to 31, so a bare line feed disappears
                ' without leaving a space.
                result = Replace(result, Chr(&HD), " ")
                For index = 0 To 31
                    result = Replace(result, Chr(index), "")
                Next
            End If

            Return result

        Catch x As Exception
            result = ""
            Return result
        Finally
            clientSocket.Close()
        End Try

    End Function

    Public Function GetSerialNumber(ByVal address As String) As String
        'serial
        Dim clientSocket As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim result As String = ""

        Try
            Dim receiveBuffer(511) As Byte
            Dim index As Short

            Dim sendBuffer() As Byte

            Dim response, command As String

            response = ""
            ' Same command as GetFirmwareVersion. The two differ only in the offsets used to slice
            ' the reply, and each opens its own connection.
            command = "@PJL INFO ID" & ControlChars.Lf

            For index = 0 To Len(command) - 1
                ReDim Preserve sendBuffer(index)
                sendBuffer(index) = Asc(Mid(command, index + 1, 1))
            Next

            Dim printerEndPoint As New Net.IPEndPoint(IPAddress.Parse(address), PrinterPort)
            clientSocket.Connect(printerEndPoint)
            Dim bytesSent As Integer = clientSocket.Send(sendBuffer)
            clientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 5000)
            Dim bytesReceived As Integer = clientSocket.Receive(receiveBuffer)
            For index = 0 To UBound(receiveBuffer)
                If receiveBuffer(index) <> &H0 Then response &= Chr(receiveBuffer(index))
            Next

            If response = "" Then
                result = ""
            Else
                ' Keeps character 28 through the fourth-from-last character. A reply under 30
                ' characters makes Mid throw, and the result is an empty string.
                result = Mid(response, 28, Len(response) - 30)
            End If

            Return result

        Catch x As Exception
            result = ""
            Return result
        Finally
            clientSocket.Close()
        End Try

    End Function


    Public Function GetFirmwareVersion(ByVal address As String) As String
        Dim clientSocket As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim result As String = ""
        result = ""

        Try
            Dim receiveBuffer(511) As Byte
            Dim index As Short

            Dim sendBuffer() As Byte

            Dim response, command As String

            response = ""
            command = "@PJL INFO ID" & ControlChars.Lf

            For index = 0 To Len(command) - 1
                ReDim Preserve sendBuffer(index)
                sendBuffer(index) = Asc(Mid(command, index + 1, 1))
            Next

            Dim printerEndPoint As New Net.IPEndPoint(IPAddress.Parse(address), PrinterPort)
            clientSocket.Connect(printerEndPoint)
            Dim bytesSent As Integer = clientSocket.Send(sendBuffer)
            clientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 5000)
            Dim bytesReceived As Integer = clientSocket.Receive(receiveBuffer)
            For index = 0 To UBound(receiveBuffer)
                If receiveBuffer(index) <> &H0 Then response &= Chr(receiveBuffer(index))
            Next

            If response = "" Then
                result = ""
            Else
                ' Starts at character 15 of the same reply that GetSerialNumber cuts at 28, and
                ' still drops the last 3 characters.
                result = Mid(response, 15, Len(response) - 17)
            End If

            Return result

        Catch x As Exception
            result = ""
            Return result
        Finally
            clientSocket.Close()
        End Try

    End Function


    ''' <summary>
    ''' Returns the text between the level tag and the next sequence of two spaces followed by
    ''' "&lt;", matching the tag case-insensitively. It returns an empty string when the tag is
    ''' absent.
    ''' </summary>
    Public Function ExtractDelimitedField(ByVal content As String) As String
        ' Any error jumps to L0, which leaves the empty string set below as the result. This
        ' happens when no end marker is found (InStr returns 0, so the length is negative) or when
        ' a position beyond 32767 overflows the Short.
        On Error GoTo L0
        ExtractDelimitedField = ""
        Dim position As Short = InStr(1, content, "<XPATH name=marker_supplies_level_100_supply_0>", CompareMethod.Text)
        If position > 0 Then
            position = position + Len("<XPATH name=marker_supplies_level_100_supply_0>")
            Dim endPosition As Short = InStr(position, content, "  <", CompareMethod.Text)
            ' For example, if the tag is followed by "42  <", the slice is "42".
            Return Mid(content, position, endPosition - position)
        Else
            Return ""
        End If
L0:
    End Function
    ''' <summary>
    ''' Same extraction and error handling as ExtractDelimitedField, keyed on the max-capacity tag
    ''' instead of the level tag.
    ''' </summary>
    Public Function ExtractDelimitedValue(ByVal content As String) As String
        On Error GoTo L0
        ExtractDelimitedValue = ""
        Dim position As Short = InStr(1, content, "<XPATH name=marker_supplies_max_capacity_100_supply_0>", CompareMethod.Text)
        If position > 0 Then
            position = position + Len("<XPATH name=marker_supplies_max_capacity_100_supply_0>")
            Dim endPosition As Short = InStr(position, content, "  <", CompareMethod.Text)
            Return Mid(content, position, endPosition - position)
        Else
            Return ""
        End If
L0:
    End Function


    ''' <summary>
    ''' Treats the printer as online when a TCP connection to port 9100 opens and the ?MODEL command
    ''' is sent. No reply is read.
    ''' </summary>
    Public Function IsPrinterOnline(ByVal model As String, ByVal address As String) As Boolean

        Dim index As Short
        Dim sendBuffer() As Byte
        Dim command As String = ""
        Dim clientSocket As Socket = Nothing
        Dim printerEndPoint As EndPoint = Nothing

        Try
            IsPrinterOnline = False

            command = "?MODEL " & model & ControlChars.Cr

            For index = 0 To Len(command) - 1
                ReDim Preserve sendBuffer(index)
                sendBuffer(index) = Asc(Mid(command, index + 1, 1))
            Next

            clientSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            printerEndPoint = New Net.IPEndPoint(IPAddress.Parse(address), PrinterPort)
            clientSocket.Connect(printerEndPoint)
            Dim bytesSent As Integer = clientSocket.Send(sendBuffer)
            clientSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 5000)
            IsPrinterOnline = True
        Catch x As Exception
            IsPrinterOnline = False
        Finally
            ' Close sits in its own Try so that an error there, including one from a socket that
            ' was never created, cannot change the result already set.
            Try
                clientSocket.Close()
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Sends the command as UTF-8 over TCP and collects every reply chunk until the connection
    ''' drops or the printer stays silent for longer than receiveTimeout.
    ''' </summary>
    Public Function SendCommand(ByVal address As IPAddress, ByVal command As String, Optional ByVal sendTimeout As Integer = 5000, Optional ByVal receiveTimeout As Integer = 5000) As String

        Dim client As New TcpClient
        Dim result As String = ""
        Dim Buffer(4195) As Byte

        Try
            Dim printerEndPoint As EndPoint = New IPEndPoint(address, PrinterPort)
            client.SendTimeout = sendTimeout
            client.ReceiveTimeout = receiveTimeout
            client.Connect(printerEndPoint)

            Dim stream As NetworkStream = client.GetStream()
            stream.Write(Text.Encoding.UTF8.GetBytes(command), 0, Text.Encoding.UTF8.GetByteCount(command))

            ' Measures idle time: it runs while no data is waiting and is reset to zero whenever
            ' data arrives. With receiveTimeout at 5000, a reply arriving in chunks keeps the loop
            ' going, and the loop ends once 5000 ms pass with nothing new.
            Dim idleTimer As New Stopwatch

            While client.Connected AndAlso idleTimer.ElapsedMilliseconds <= receiveTimeout
                If (stream.DataAvailable) Then

                    idleTimer.Reset()
                    Dim bytesRead As Integer = stream.Read(Buffer, 0, Buffer.Length)
                    ' Each chunk loses its trailing zero bytes and surrounding whitespace before
                    ' it is appended, so whitespace at chunk edges is lost.
                    result &= Text.Encoding.UTF8.GetString(Buffer, 0, bytesRead).TrimEnd(Chr(0)).Trim()
                Else
                    idleTimer.Start()
                End If
            End While

            idleTimer.Stop()
            stream = Nothing

        Catch x As IO.IOException
        Catch x As ObjectDisposedException
        Catch x As Exception
            ' IO and disposal errors keep whatever was read so far, while any other exception
            ' discards it.
            result = ""
        Finally
            ' Closes the stream only while still connected, then closes the client in every case.
            If client.Connected Then client.GetStream().Close()
            client.Close()
        End Try

        Return result.TrimEnd(Chr(0)).Trim()
    End Function

    ''' <summary>
    ''' Returns a connected TcpClient for the caller to use and close, or Nothing when the
    ''' connection fails. Either outcome is logged.
    ''' </summary>
    Public Function OpenConnection(ByVal host As String) As TcpClient

        Dim client As New TcpClient

        Try
            Dim printerEndPoint As New IPEndPoint(IPAddress.Parse(host), PrinterPort)
            client.Connect(printerEndPoint)

            If (client.Connected) Then
                Log.LogInfo("Connection has established to " & host & ":" & PrinterPort)
            Else
                Log.LogError("Could not connect to " & host & ":" & PrinterPort)
                client = Nothing
            End If
        Catch x As Exception
            Log.LogError("Error occurred on connection: {0}", x.Message)
            Log.LogDebug(x.StackTrace)
            ' The failed client is closed here because the caller receives Nothing and cannot
            ' close it.
            client.Close()
            client = Nothing
        End Try

        Return client
    End Function
End Class
