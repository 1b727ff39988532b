Imports System.IO
Imports System.Security.Cryptography
Imports System.IO.Compression

''' <summary>
''' Decodes a payload whose first byte holds flags. Bit 0x1 selects DES decryption, with the IV and
''' key read from the stream. Bit 0x2 selects deflate decompression of the decrypted bytes, or of
''' the raw stream when 0x1 is clear. With neither bit set, the rest of the stream comes back
''' unchanged.
''' </summary>
Friend Class PayloadDecoder
    ''' <summary>
    ''' DecodePayload holds this lock for its whole run because both shared buffers below are
    ''' cleared and refilled on every call.
    ''' </summary>
    Shared SyncRoot As New Object
    ''' <summary>
    ''' Integer.MaxValue is a sentinel meaning "size the decrypt buffer from the input length". Any
    ''' other value becomes the buffer's initial capacity.
    ''' </summary>
    Shared DecryptCapacity As Integer = Integer.MaxValue
    ''' <summary>
    ''' Integer.MinValue is the matching sentinel for the inflate buffer, which is then sized at
    ''' twice the source length.
    ''' </summary>
    Shared InflateCapacity As Integer = Integer.MinValue

    Private Shared DecryptBuffer As MemoryStream = Nothing
    Private Shared InflateBuffer As MemoryStream = Nothing
    ''' <summary>
    ''' The input must be seekable, since Length and Position drive the block loop. With flags 0x3
    ''' the bytes are read as flag, 8-byte IV, 8-byte key, then ciphertext, and the inflated
    ''' plaintext is returned.
    ''' </summary>
    Friend Shared Function DecodePayload(ByVal input As Stream) As Byte()
        SyncLock SyncRoot
            Dim source As Stream = input
            Dim decoded As MemoryStream = Nothing
            Dim flags As Byte = input.ReadByte()
            ' Only bits 0x1 and 0x2 are tested, so any other flag bits are ignored.
            If (flags And &H1) <> 0 Then
                Dim des As New DESCryptoServiceProvider
                ' VB array bounds are inclusive, so iv(7) holds 8 bytes, matching the DES block
                ' size.
                Dim iv(7) As Byte
                Dim ivRead As Integer = input.Read(iv, 0, 8)
                des.IV = iv
                Dim key As Byte() = New Byte(7) {}
                Dim keyRead As Integer = input.Read(key, 0, 8)
                Dim use_default_key As Boolean = True

                For Each keyByte As Byte In key
                    If keyByte <> 0 Then
                        use_default_key = False
                        Exit For
                    End If
                Next
                ' A key field of all zero bytes stands for "no key given", and the executing
                ' assembly's public key token is used in its place.
                If use_default_key Then key = System.Reflection.Assembly.GetExecutingAssembly.GetName.GetPublicKeyToken()

                des.Key = key
                If DecryptBuffer Is Nothing Then
                    If DecryptCapacity = Integer.MaxValue Then
                        DecryptBuffer = New MemoryStream(CInt(input.Length))
                    Else
                        DecryptBuffer = New MemoryStream(DecryptCapacity)
                    End If
                End If
                ' Clearing length and position reuses the allocation while dropping the previous
                ' call's plaintext.
                DecryptBuffer.SetLength(0)
                DecryptBuffer.Position = 0
                Dim decryptor As ICryptoTransform = des.CreateDecryptor()
                Dim input_length As Integer = decryptor.InputBlockSize
                Dim output_length As Integer = decryptor.OutputBlockSize
                Dim outputBlock As Byte() = New Byte(decryptor.OutputBlockSize - 1) {}
                Dim inputBlock As Byte() = New Byte(decryptor.InputBlockSize - 1) {}

                Dim position As Integer = input.Position
                ' The strict < always leaves the last 1 to 8 bytes for TransformFinalBlock, which
                ' removes the padding. Example: an input of 49 bytes starts here at position 17 (1
                ' flag, 8 IV, 8 key bytes). Blocks at 17, 25 and 33 go through TransformBlock, and
                ' bytes 41 to 48 form the final block.
                While position + input_length < input.Length
                    Dim blockRead As Integer = input.Read(inputBlock, 0, input_length)
                    Dim written As Integer
                    ' The decryptor may hold a block back until it sees the final one, so only the
                    ' returned count is written.
                    written = decryptor.TransformBlock(inputBlock, 0, input_length, outputBlock, 0)
                    DecryptBuffer.Write(outputBlock, 0, written)
                    position += input_length
                End While
                Dim lastRead As Integer = input.Read(inputBlock, 0, CInt(input.Length - position))
                Dim finalBlock As Byte() = decryptor.TransformFinalBlock(inputBlock, 0, CInt((input.Length - position)))
                DecryptBuffer.Write(finalBlock, 0, finalBlock.Length)

                ' Rewinding lets the inflate step read the plaintext from its start.
                source = DecryptBuffer
                source.Position = 0
                decoded = DecryptBuffer
            End If

            If (flags And &H2) <> 0 Then
                Try
                    If InflateBuffer Is Nothing Then
                        If InflateCapacity = Integer.MinValue Then
                            ' Twice the compressed length is only a starting capacity; the
                            ' MemoryStream grows as needed.
                            InflateBuffer = New MemoryStream(CInt(source.Length) * 2)
                        Else
                            InflateBuffer = New MemoryStream(InflateCapacity)
                        End If
                    End If
                    InflateBuffer.SetLength(0)
                    InflateBuffer.Position = 0
                    Dim inflater As Compression.DeflateStream = New Compression.DeflateStream( _
                        source, _
                        Compression.CompressionMode.Decompress)
                    Dim read_length As Integer = 1000
                    Dim b(read_length - 1) As Byte
                    Dim actual As Integer
                    ' Reading continues while each call fills the whole 1000-byte buffer, and a
                    ' shorter read ends the loop.
                    Do
                        actual = inflater.Read(b, 0, read_length)
                        If actual > 0 Then
                            InflateBuffer.Write(b, 0, actual)
                        End If
                    Loop While (actual >= read_length)

                    ' This assignment runs only after the loop completes. If inflation throws, the
                    ' empty Catch leaves decoded as it was: the decrypted data, or Nothing.
                    decoded = InflateBuffer
                Catch
                End Try

            End If
            If Not decoded Is Nothing Then
                ' ToArray copies the bytes, so the returned array is unaffected when the shared
                ' buffer is reused on the next call.
                Dim output As Byte() = decoded.ToArray
                Return output
            Else
                ' This returns whatever follows the input's current position. For a 10-byte stream
                ' read only up to its flag byte, that is 9 bytes (upper bound 8).
                Dim remaining(input.Length - input.Position - 1) As Byte
                Dim actual As Integer = input.Read(remaining, 0, remaining.Length)
                Return remaining
            End If
        End SyncLock
    End Function

End Class
