Imports System.IO

#Region " PayloadDecoder "
''' <summary>
''' Holds only shared state and one shared decoder, so every caller goes through Decode and the
''' buffers below are reused across calls.
''' </summary>
Friend Class PayloadDecoder

#Region " Private Members "

    ''' <summary>
    ''' Reused output buffer for the decryption step; it is created once, on first use, and rewound
    ''' on each call rather than reallocated.
    ''' </summary>
    Private Shared s_CompressMemoryStream As MemoryStream = Nothing
    ''' <summary>
    ''' Reused output buffer for the decompression step, handled the same way as the decryption
    ''' buffer.
    ''' </summary>
    Private Shared s_resultMemoryStream As MemoryStream = Nothing

    ''' <summary>
    ''' Guards the two shared buffers, which every call writes into.
    ''' </summary>
    Private Shared ReadOnly lockObject As New Object()
    ''' <summary>
    ''' Int32.MaxValue acts as a marker: while it holds, the first decryption buffer is sized to the
    ''' source length instead.
    ''' </summary>
    Private Shared s_initialCompressSize As Integer = Int32.MaxValue
    ''' <summary>
    ''' Int32.MinValue acts as a marker: while it holds, the first decompression buffer gets twice
    ''' the working stream's length, so a 500-byte input starts with 1000 bytes of capacity.
    ''' </summary>
    Private Shared s_initialVersionSize As Integer = Int32.MinValue

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Public Static Methods  "

    ''' <summary>Decompresses the Stream, if necessary.</summary>
    ''' <param name="source">The <see cref="System.IO.Stream"/> containing the serialized data in it's current state of masking.</param>
    ''' <returns>A byte array containing the decompressed Stream data.</returns>
    Friend Shared Function Decode(ByVal source As System.IO.Stream) As Byte()

        ' The whole decode runs under the lock because both shared buffers are written and read
        ' back before returning.
        SyncLock lockObject

            Dim workingStream As System.IO.Stream = source

            Dim resultMemoryStream As IO.MemoryStream = Nothing

            ' The first byte is a flag set: bit &H1 means encrypted and bit &H2 means compressed,
            ' so a mask of 3 decrypts first and then inflates the decrypted bytes.
            Dim mask As Byte = CByte(source.ReadByte())

            'Decryption
            If ((mask And &H1) <> 0) Then

                Dim algorithm As New System.Security.Cryptography.DESCryptoServiceProvider()

                ' Obtain the IV from the stream
                Dim iv() As Byte = New Byte(7) {}
                ' After the mask byte come an 8-byte IV and then an 8-byte key, so the ciphertext
                ' starts at position 17.
                Dim n As Integer = CInt(source.Read(iv, 0, 8))
                algorithm.IV = iv

                ' Obtain the Key from the stream
                Dim key() As Byte = New Byte((iv.Length) - 1) {}
                n = CInt(source.Read(key, 0, 8))

                Dim allZeros As Boolean = True
                For Each k As Byte In key
                    If k <> 0 Then
                        allZeros = False
                        Exit For
                    End If
                Next k

                ' An all-zero key field is replaced by the executing assembly's public key token.
                If (allZeros) Then
                    key = Reflection.Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken()
                End If
                algorithm.Key = key

                If s_CompressMemoryStream Is Nothing Then
                    If s_initialCompressSize = Int32.MaxValue Then
                        s_CompressMemoryStream = New IO.MemoryStream(CInt(source.Length))
                    Else
                        s_CompressMemoryStream = New IO.MemoryStream(s_initialCompressSize)
                    End If
                End If

                ' Rewinding makes each call overwrite the buffer from the start.
                s_CompressMemoryStream.Position = 0

                Dim decrypter As System.Security.Cryptography.ICryptoTransform = algorithm.CreateDecryptor()
                Dim inputBlockSize As Integer = decrypter.InputBlockSize
                Dim outputBlockSize As Integer = decrypter.OutputBlockSize
                Dim outputBlock(decrypter.OutputBlockSize - 1) As Byte
                Dim inputBlock(decrypter.InputBlockSize - 1) As Byte

                Dim readBytes As Integer
                Dim writeBytes As Integer

                Dim i As Int32 = CInt(source.Position)
                ' Full 8-byte blocks are transformed only while more than one block remains. With
                ' the ciphertext at 17 and length 41, blocks at 17 and 25 go through this loop,
                ' and the last 8 bytes are left for the final transform.
                While (i + inputBlockSize < source.Length)
                    readBytes = CInt(source.Read(inputBlock, 0, inputBlockSize))
                    writeBytes = decrypter.TransformBlock(inputBlock, 0, inputBlockSize, outputBlock, 0)
                    s_CompressMemoryStream.Write(outputBlock, 0, writeBytes)
                    i = (i + inputBlockSize)
                End While

                Dim readBytes2 As Int32
                readBytes2 = CInt(source.Read(inputBlock, 0, CInt((source.Length - i))))
                ' TransformFinalBlock handles the trailing block and removes its padding, so it
                ' may return fewer bytes than it reads.
                Dim workingBlock() As Byte = decrypter.TransformFinalBlock(inputBlock, 0, CInt((source.Length - i)))
                s_CompressMemoryStream.Write(workingBlock, 0, workingBlock.Length)

                workingStream = s_CompressMemoryStream

                ' Rewinding lets the decompression step read the decrypted bytes from their start.
                workingStream.Position = 0
                resultMemoryStream = s_CompressMemoryStream

            End If

            'Decompression
            If ((mask And &H2) <> 0) Then
                Try
                    If s_resultMemoryStream Is Nothing Then
                        If s_initialVersionSize = Int32.MinValue Then
                            s_resultMemoryStream = New IO.MemoryStream(CInt(workingStream.Length) * 2)
                        Else
                            s_resultMemoryStream = New IO.MemoryStream(s_initialVersionSize)
                        End If
                    End If

                    s_resultMemoryStream.Position = 0

                    ' Without encryption, workingStream is still the source, positioned just after
                    ' the mask byte.
                    Dim decompStream As New Compression.DeflateStream(workingStream, IO.Compression.CompressionMode.Decompress)
                    Dim toRead As Integer = 1000
                    Dim readBytes As Integer
                    Dim data(toRead - 1) As Byte
                    ' Inflated data is copied in chunks of 1000 bytes.
                    Do
                        readBytes = CInt(decompStream.Read(data, 0, toRead))
                        If readBytes > 0 Then
                            s_resultMemoryStream.Write(data, 0, readBytes)
                        End If
                    Loop While (readBytes >= toRead)

                    ' A failure inside the Try leaves this unset, so the result falls back to the
                    ' decrypted buffer, or to the raw copy below.
                    resultMemoryStream = s_resultMemoryStream
                Catch
                End Try
            End If

            If (Not resultMemoryStream Is Nothing) Then
                Return resultMemoryStream.ToArray()
            End If

            ' Reached when no step produced a result; the remaining bytes of source, from its
            ' current position, are returned as they are.
            Dim buf(CInt(source.Length - source.Position) - 1) As Byte
            Dim n2 As Integer
            n2 = CInt(source.Read(buf, 0, buf.Length))
            Return buf

        End SyncLock

    End Function

#End Region

End Class
#End Region
