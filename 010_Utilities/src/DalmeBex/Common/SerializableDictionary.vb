Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace DalmeBex.Common

    ''' <summary>
    ''' A Dictionary that XmlSerializer can write and read: each pair is an item element holding a
    ''' key and a value element, each written by an XmlSerializer for its type. ToString gives the
    ''' XML, FromXml reads it back.
    ''' </summary>
    <XmlRoot("dictionary")> _
    Public Class SerializableDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)
        Implements IXmlSerializable

        Public Sub New()
        End Sub

        Public Sub New(ByVal dictionary As IDictionary(Of TKey, TValue))
            MyBase.New(dictionary)
        End Sub

        Public Shared Function FromXml(ByVal xml As String) As SerializableDictionary(Of TKey, TValue)
            Dim serializer As New XmlSerializer(GetType(SerializableDictionary(Of TKey, TValue)))
            Using reader As New StringReader(xml)
                Return CType(serializer.Deserialize(reader), SerializableDictionary(Of TKey, TValue))
            End Using
        End Function

        Public Overrides Function ToString() As String
            Dim serializer As New XmlSerializer(Me.GetType())
            Using writer As New StringWriter()
                serializer.Serialize(writer, Me)
                Return writer.ToString()
            End Using
        End Function

        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Overridable Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            Dim isEmpty As Boolean = reader.IsEmptyElement

            reader.Read()
            If isEmpty Then Return
            reader.MoveToContent()
            While reader.NodeType <> XmlNodeType.EndElement
                reader.ReadStartElement("item")
                reader.ReadStartElement("key")
                Dim key As TKey = CType(keySerializer.Deserialize(reader), TKey)
                reader.ReadEndElement()
                reader.ReadStartElement("value")
                Dim value As TValue = CType(valueSerializer.Deserialize(reader), TValue)
                reader.ReadEndElement()
                Me.Add(key, value)
                reader.ReadEndElement()
                reader.MoveToContent()
            End While
            reader.ReadEndElement()
        End Sub

        Public Overridable Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))

            For Each pair As KeyValuePair(Of TKey, TValue) In Me
                writer.WriteStartElement("item")
                writer.WriteStartElement("key")
                keySerializer.Serialize(writer, pair.Key)
                writer.WriteEndElement()
                writer.WriteStartElement("value")
                valueSerializer.Serialize(writer, pair.Value)
                writer.WriteEndElement()
                writer.WriteEndElement()
            Next
        End Sub

    End Class

End Namespace
