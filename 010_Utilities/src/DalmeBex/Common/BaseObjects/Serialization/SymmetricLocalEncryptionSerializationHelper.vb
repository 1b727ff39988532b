Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports Utilities

Namespace DalmeBex.Common.BaseObjects.Serialization

    ''' <summary>
    ''' Keeps the serialized data as a Base64 string of TripleDES ciphertext whose key and IV come
    ''' from the local hardware fingerprint. The text inside the ciphertext is itself Base64 of
    ''' compressed UTF-8, and _saveDataString and _loadDataString undo each other step for step.
    ''' </summary>
    <Serializable()> _
    <Obsolete("Way over-complicated. Use Encryption.SymmetricEncryptionHelper and serialization instead")> _
    Public Class SymmetricLocalEncryptionSerializationHelper
        Inherits SerializationHelperBase

        ''' <summary>
        ''' Key and IV bytes passed to TripleDES for both encryption and decryption. TripleDES takes
        ''' a 16- or 24-byte key and an 8-byte IV, so these arrays must have those lengths or
        ''' CreateEncryptor and CreateDecryptor throw.
        ''' </summary>
        Protected _encryptionKey() As Byte
        Protected _encryptionVector() As Byte

        Public Sub New()
            MyBase.New()
            ' The key is the Base64-decoded SerialHash and the IV is the decoded
            ' ReversedSerialHash. Reading the data back therefore needs HardwareFingerprint to
            ' return the same two values it returned when the data was written.
            _encryptionKey = Convert.FromBase64String(New HardwareFingerprint().SerialHash)
            _encryptionVector = Convert.FromBase64String(New HardwareFingerprint().ReversedSerialHash)
        End Sub

        Public Sub New(ByVal serializedData As String)
            ' Uses the same key derivation as the parameterless constructor, with the stored
            ' string passed to the base constructor.
            MyBase.New(serializedData)
            _encryptionKey = Convert.FromBase64String(New HardwareFingerprint().SerialHash)
            _encryptionVector = Convert.FromBase64String(New HardwareFingerprint().ReversedSerialHash)
        End Sub

        ''' <summary>
        ''' Lets a subclass supply its own key and IV. A Nothing argument is stored as an empty
        ''' array, so the fields are never Nothing.
        ''' </summary>
        Protected Sub New(ByVal encryptionKey() As Byte, ByVal encryptionVector() As Byte)
            MyBase.New()

            If encryptionKey IsNot Nothing Then
                _encryptionKey = encryptionKey
            Else
                _encryptionKey = New Byte() {}
            End If

            If encryptionVector IsNot Nothing Then
                _encryptionVector = encryptionVector
            Else
                _encryptionVector = New Byte() {}
            End If
        End Sub

        ''' <summary>
        ''' Reverses _saveDataString: it Base64-decodes _data, decrypts it with TripleDES, reads the
        ''' plaintext as UTF-8 text, Base64-decodes that text, decompresses it and decodes the
        ''' result as UTF-8. An empty or Nothing _data returns String.Empty. Errors in the first
        ''' Base64 step or in decryption are not caught and reach the caller; only the decompression
        ''' step has a fallback.
        ''' </summary>
        Protected Overrides Function _loadDataString() As String
            ' var results
            Dim strDecryptedPayloadDataBase64UTF8 As String = String.Empty
            Dim strDecryptedPayload As String = String.Empty

            ' Check for NULL
            If Not String.IsNullOrEmpty(_data) Then

                ' Convert to Byte Array
                Dim arrBase64Data() As Byte = Convert.FromBase64String(_data)

                ' Decrypte Byte Array
                Dim srResults As IO.StreamReader
                Dim csCryptoStream As CryptoStream
                Using tdesProvider As New TripleDESCryptoServiceProvider(), ictDecryptor As ICryptoTransform = tdesProvider.CreateDecryptor(_encryptionKey, _encryptionVector)
                    Dim msMemoryStream As New IO.MemoryStream(arrBase64Data)
                    csCryptoStream = New CryptoStream(msMemoryStream, ictDecryptor, CryptoStreamMode.Read)
                    ' The UTF-8 reader skips the byte order mark that the StreamWriter in
                    ' _saveDataString writes first. Without that skip, the leading bytes would
                    ' break the Base64 parse that follows.
                    srResults = New IO.StreamReader(csCryptoStream, System.Text.Encoding.UTF8)

                    ' The Finally block closes the reader and all the streams even when ReadToEnd
                    ' throws, for example on a padding error during decryption.
                    Try
                        ' Load Results
                        strDecryptedPayloadDataBase64UTF8 = srResults.ReadToEnd
                    Finally
                        ' Close all
                        srResults.Close()
                        csCryptoStream.Close()
                        csCryptoStream.Clear()
                        msMemoryStream.Close()
                    End Try
                End Using


                ' Convert decryption results to Byte Array
                Dim arrDecryptedPayloadDataUTF8() As Byte = Convert.FromBase64String(strDecryptedPayloadDataBase64UTF8)

                Try
                    ' This is the primary path: the inner bytes are the DataCompression.Compress
                    ' output written by _saveDataString.
                    Dim arrDeCompressedPayload() As Byte = DataCompression.Decompress(arrDecryptedPayloadDataUTF8)
                    strDecryptedPayload = System.Text.Encoding.UTF8.GetString(arrDeCompressedPayload)
                Catch ex As System.Exception
                    ' Perhaps in older (previous) version the data was only not compressed?

                    ' Try Legacy
                    '   Or maybe data was compressed with Stream Decompressor?
                    Try
                        ' This fallback runs when DataCompression.Decompress throws. It treats the
                        ' bytes as a GZip stream and reads the content as UTF-8 text. If this also
                        ' fails, an ApplicationException wrapping the second error is thrown.
                        Dim strmResult As New System.IO.MemoryStream(arrDecryptedPayloadDataUTF8)
                        Dim srObjectStreamFixDecompressed As System.IO.StreamReader
                        Dim gzsDeCompressor As New System.IO.Compression.GZipStream(strmResult, IO.Compression.CompressionMode.Decompress)
                        srObjectStreamFixDecompressed = New System.IO.StreamReader(gzsDeCompressor, System.Text.Encoding.UTF8)
                        strDecryptedPayload = srObjectStreamFixDecompressed.ReadToEnd
                        srObjectStreamFixDecompressed.Close()
                        gzsDeCompressor.Close()
                        strmResult.Close()

                    Catch exNotStream As System.Exception
                        Throw New ApplicationException(EmbeddedResources.ReadLengthPrefixedString(608), exNotStream)
                    End Try
                End Try


            End If

            Return strDecryptedPayload
        End Function

        ''' <summary>
        ''' Builds the stored value in the reverse order of _loadDataString: UTF-8 bytes, then
        ''' compression, Base64, TripleDES encryption, and Base64 again. Example: 20 Base64
        ''' characters plus the 3-byte byte order mark make 23 plaintext bytes. TripleDES padding
        ''' rounds that up to 24 bytes, which become 32 Base64 characters in SerializedData.
        ''' </summary>
        Protected Overrides Sub _saveDataString(ByVal strData As String)
            ' Convert String to Byte Array
            Dim strBase64Data As String = String.Empty
            Dim arrCompressedPayload() As Byte = New Byte() {}

            ' Try ZIP
            Dim arrUnCompressedPayload() As Byte = System.Text.Encoding.UTF8.GetBytes(strData)
            arrCompressedPayload = DataCompression.Compress(arrUnCompressedPayload)

            strBase64Data = Convert.ToBase64String(arrCompressedPayload)

            Dim strEncryptedPayloadDataBase64UTF8 As String = String.Empty
            Dim arrEncryptedPayloadDataBase64UTF8() As Byte = New Byte() {}

            ' Encrypt Byte Array
            Dim csCryptoStream As CryptoStream
            Dim msMemoryStream As New IO.MemoryStream()
            ' Each save uses a new TripleDESCryptoServiceProvider with its default mode and
            ' padding. The key and IV must match the ones the reading side passes to
            ' CreateDecryptor.
            csCryptoStream = New CryptoStream(msMemoryStream, New TripleDESCryptoServiceProvider().CreateEncryptor(_encryptionKey, _encryptionVector), CryptoStreamMode.Write)

            ' Write results
            Dim swResults As New System.IO.StreamWriter(csCryptoStream, System.Text.Encoding.UTF8)
            swResults.Write(strBase64Data)

            ' Close all
            swResults.Close()
            csCryptoStream.Close()
            csCryptoStream.Clear()

            ' Get Encryption Results
            arrEncryptedPayloadDataBase64UTF8 = msMemoryStream.ToArray()

            ' Convert Encryption results to Base64 String
            strEncryptedPayloadDataBase64UTF8 = Convert.ToBase64String(arrEncryptedPayloadDataBase64UTF8)

            ' Save string to Serialization data holder
            SerializedData = strEncryptedPayloadDataBase64UTF8
            msMemoryStream.Close()
        End Sub

    End Class

End Namespace
