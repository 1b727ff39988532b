Imports System.Security.Cryptography

Namespace Utilities
    <Obsolete("Please use DalmeBex.Common.Encryption.AsymmetricEncryptionHelper")> _
    Public Class SignedDataHelper
        Private m_Signature As String
        Private m_Payload As Object

        ''' <summary>
        ''' Returns the signature made by the current class instance.
        ''' </summary>
        ''' <value>Current assigned signature string, or Nothing (String) if not set</value>
        Public ReadOnly Property Signature() As String
            Get
                Return m_Signature
            End Get
        End Property

        ''' <summary>
        ''' Contains the last deserialized object.
        ''' </summary>
        ''' <value>Current value holding an object, or Nothing if no deserialization have taken place</value>
        Public ReadOnly Property Payload() As Object
            Get
                If m_Payload IsNot Nothing Then
                    Return m_Payload
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Holds private and public keys.
        ''' </summary>
        Public Structure RsaKeyPair

            ''' <summary>Private key.</summary>
            Public PrivateParameters As RSAParameters

            ''' <summary>Public key.</summary>
            Public PublicParameters As RSAParameters
        End Structure

        ''' <summary>
        ''' Generates a new RSA key pair
        ''' </summary>
        ''' <returns>A RSA key pair of type SignedDataHelper.RsaKeyPair</returns>
        Public Shared Function GenerateKeyPair() As RsaKeyPair
            Using csp As New RSACryptoServiceProvider
                Dim KeyPair As New RsaKeyPair With {.PublicParameters = csp.ExportParameters(False), .PrivateParameters = csp.ExportParameters(True)}
                Return KeyPair
            End Using
        End Function

        ''' <summary>
        ''' Returns an RSAParameters instance from a Base64-encoded and serialized string
        ''' </summary>
        ''' <param name="serializedKey">Base64-encoded and serialized RSAParameters instance</param>
        ''' <returns>RSAParameters instance</returns>
        Public Shared Function DeserializeKey(serializedKey As String) As RSAParameters
            Try
                Dim encodedXML As String = System.Text.Encoding.Unicode.GetString(Convert.FromBase64String(serializedKey))
                Dim textReader As New System.IO.StringReader(encodedXML)
                Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(RSAParameters))
                Dim xrs As New System.Xml.XmlReaderSettings()
                xrs.CheckCharacters = False
                Dim r As System.Xml.XmlReader = System.Xml.XmlReader.Create(textReader, xrs)
                Dim result = xs.Deserialize(r)

                If result Is Nothing Then
                    Return Nothing
                Else
                    Return DirectCast(result, RSAParameters)
                End If

            Catch ex As Exception
                Throw New ArgumentException("The serialized key could not be read.", "serializedKey", ex)
            End Try
        End Function

        ''' <summary>
        ''' Returns a Base64-encoded and serialized string from an RSAParameters instance
        ''' </summary>
        ''' <param name="key">RSAParameters instance</param>
        ''' <returns>Base64-encoded and serialized string</returns>
        Public Shared Function SerializeKey(key As RSAParameters) As String
            Try
                Dim textWriter As New System.IO.StringWriter
                Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(RSAParameters))
                xs.Serialize(textWriter, key)
                Return Convert.ToBase64String(System.Text.Encoding.Unicode.GetBytes(textWriter.ToString))
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Compresses and signs data using RSA and private key
        ''' </summary>
        ''' <param name="content">Data to be compressed and signed</param>
        ''' <param name="privateKey">Private key to be used in RSA signature</param>
        ''' <returns>An RSA signature if successful, or Nothing (String) if not</returns>
        Public Function Sign(content As Byte(), privateKey As RSAParameters) As String
            Try
                Dim data As Byte() = DataCompression.Compress(content)
                Dim cryptHash As Byte() = New Security.Cryptography.SHA1Managed().ComputeHash(data)
                Dim Signature As Byte()

                Using RSA As New RSACryptoServiceProvider
                    RSA.ImportParameters(privateKey)
                    Dim signFormatter As New RSAPKCS1SignatureFormatter(RSA)
                    signFormatter.SetHashAlgorithm(EmbeddedResources.ReadLengthPrefixedString(18708))
                    Signature = signFormatter.CreateSignature(cryptHash)
                End Using

                m_Signature = Convert.ToBase64String(Signature) & EmbeddedResources.ReadLengthPrefixedString(18717) & Convert.ToBase64String(data)
                Return m_Signature
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Serializes and then signs object using RSA and private key
        ''' </summary>
        ''' <param name="content">Object to be serialized and signed</param>
        ''' <param name="privateKey">Private key to be used in RSA signature</param>
        ''' <returns>An RSA signature if successful, or Nothing (String) if not</returns>
        Public Function Sign(content As Object, privateKey As RSAParameters) As String
            Try
                Using textWriter As New System.IO.StringWriter
                    Dim xs As New System.Xml.Serialization.XmlSerializer(content.GetType)
                    xs.Serialize(textWriter, content)
                    Dim serializedString As Byte() = System.Text.Encoding.Unicode.GetBytes(textWriter.ToString)
                    Return Sign(serializedString, privateKey)
                End Using
            Catch
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Signs serialized string using RSA and private key
        ''' </summary>
        ''' <param name="content">String to be used when RSA signing. Will be converted to Byte()</param>
        ''' <param name="privateKey">Private key to be used in RSA signature</param>
        ''' <returns>An RSA signature if successful, or Nothing (String) if not</returns>
        Public Function Sign(content As String, privateKey As RSAParameters) As String
            If Not String.IsNullOrEmpty(content) Then
                Return Sign(System.Text.Encoding.Unicode.GetBytes(content), privateKey)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Signs a list of bytes using RSA and private key
        ''' </summary>
        ''' <param name="content">Bytes to be used when RSA signing. Will be converted to Byte()</param>
        ''' <param name="privateKey">Private key to be used in RSA signature</param>
        ''' <returns>An RSA signature if successful, or Nothing (String) if not</returns>
        Public Function Sign(content As List(Of Byte), privateKey As RSAParameters) As String
            If content IsNot Nothing Then
                If (content.Count > 0) Then
                    Return Sign(content.ToArray, privateKey)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Verifies RSA signature using public key, and returns deserialized object
        ''' </summary>
        ''' <param name="signedData">String containing signature and data. Example: Signature CRLF Data</param>
        ''' <param name="publicKey">Public key to be used in RSA signature verification</param>
        ''' <param name="resultType">Type of object to be deserialized from signed string</param>
        ''' <returns>Deserialized object as resultType Type if verification succeeded. Nothing if failed.</returns>
        Public Function VerifyAndExtract(signedData As String, publicKey As RSAParameters, ByVal resultType As Type) As Object
            Try
                Dim data As Byte()
                Dim signedHash As Byte()
                signedHash = Convert.FromBase64String(signedData.Split(vbCrLf)(0).Trim)
                data = Convert.FromBase64String(signedData.Split(vbCrLf)(1).Trim)

                Dim cryptHash As Byte() = New Security.Cryptography.SHA1Managed().ComputeHash(data)

                Using RSA As New RSACryptoServiceProvider
                    RSA.ImportParameters(publicKey)
                    Dim deFormatter As New RSAPKCS1SignatureDeformatter(RSA)
                    deFormatter.SetHashAlgorithm(EmbeddedResources.ReadLengthPrefixedString(18708))
                    If deFormatter.VerifySignature(cryptHash, signedHash) Then
                        Dim serializedData As Byte() = DataCompression.Decompress(data)

                        If resultType Is GetType(String) Then
                            Return System.Text.Encoding.Unicode.GetString(serializedData)
                        ElseIf resultType Is GetType(Byte()) Then
                            Return serializedData
                        ElseIf resultType Is GetType(List(Of Byte)) Then
                            Return New List(Of Byte)(serializedData)
                        Else
                            Dim xs As New System.Xml.Serialization.XmlSerializer(resultType)
                            Dim textReader As New System.IO.StringReader(System.Text.Encoding.Unicode.GetString(serializedData))
                            Dim xrs As New System.Xml.XmlReaderSettings()
                            xrs.CheckCharacters = False
                            Dim r As System.Xml.XmlReader = System.Xml.XmlReader.Create(textReader, xrs)
                            Return xs.Deserialize(r)
                        End If

                    End If
                End Using

            Catch ex As Exception

            End Try
            Return Nothing
        End Function

    End Class
End Namespace
