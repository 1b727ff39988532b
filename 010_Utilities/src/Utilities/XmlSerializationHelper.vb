Option Explicit On
Option Strict On

Namespace Utilities

    ''' <summary>
    ''' Converts objects to and from XML text with XmlSerializer, using UTF-8 bytes in a
    ''' MemoryStream in both directions.
    ''' </summary>
    Public Class XmlSerializationHelper

        <DebuggerNonUserCode()> _
        Public Sub New()
        End Sub

        ''' <summary>
        ''' A default UTF8Encoding replaces invalid bytes with U+FFFD instead of throwing. The
        ''' caller converts the Object result with CStr.
        ''' </summary>
        Private Shared Function UTF8ByteArrayToString(ByVal characters() As Byte) As Object
            Dim constructedString As String
            Dim encoding As New System.Text.UTF8Encoding()
            constructedString = encoding.GetString(characters)
            Return constructedString
        End Function

        Private Shared Function StringToUTF8ByteArray(ByVal xmlString As String) As Byte()
            Dim byteArray() As Byte
            Dim encoding As New System.Text.UTF8Encoding()
            byteArray = encoding.GetBytes(xmlString)
            Return byteArray
        End Function

        Public Shared Function SerializeToXmlString(Of T)(ByVal obj As T) As String
            Dim result As String
            Try
                Dim stream As System.IO.MemoryStream
                Dim xmlString As String = Nothing
                stream = New System.IO.MemoryStream()
                Dim writer As System.Xml.XmlTextWriter
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T))
                ' UTF8Encoding(False) writes no byte order mark, so the returned string does not
                ' start with U+FEFF.
                writer = New System.Xml.XmlTextWriter(stream, New System.Text.UTF8Encoding(False))
                serializer.Serialize(writer, obj)
                ' BaseStream is the MemoryStream passed to the writer, so this reads the
                ' serialized bytes back from that same stream.
                stream = CType(writer.BaseStream, System.IO.MemoryStream)
                xmlString = CStr(UTF8ByteArrayToString(stream.ToArray()))
                result = xmlString
            Catch ex As Exception
                ' Rethrows the exception unchanged, keeping the original stack trace.
                Throw
            End Try
            Return result
        End Function

        Public Shared Function DeserializeFromXmlString(Of T)(ByVal xmlString As String) As T
            Dim stream As System.IO.MemoryStream
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T))
            ' A Nothing xmlString makes GetBytes throw ArgumentNullException.
            stream = New System.IO.MemoryStream(StringToUTF8ByteArray(xmlString))
            Dim reader As New System.Xml.XmlTextReader(stream)
            ' The reader reports only significant whitespace, and Normalization turns on
            ' attribute-value normalization and character checks. A DTD in the input raises an
            ' XmlException, and with no XmlResolver no external resources are fetched.
            reader.WhitespaceHandling = System.Xml.WhitespaceHandling.Significant
            reader.Normalization = True
            reader.DtdProcessing = System.Xml.DtdProcessing.Prohibit
            reader.XmlResolver = Nothing
            Return CType(serializer.Deserialize(reader), T)
        End Function

    End Class

End Namespace
