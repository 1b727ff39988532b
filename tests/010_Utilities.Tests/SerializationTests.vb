Imports System.Net
Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication.ServiceBridge
Imports DalmeBex.Common.Communication.WebService
Imports Utilities

Public Class SerializationTests

    ''' <summary>Typed values survive the trip through SerializedData; a missing typed value throws.</summary>
    <Fact>
    Public Sub HelperValuesRoundTrip()
        Dim id As Guid = Guid.NewGuid()
        Dim a As New SerializationHelperBase()
        a.Int32Property("Count") = 42
        a.GuidProperty("Id") = id
        a.GenericProperty("Types", GetType(List(Of Guid))) = New List(Of Guid) From {id}

        Dim b As New SerializationHelperBase(a.SerializedData)
        Assert.Equal(42, b.Int32Property("Count"))
        Assert.Equal(id, b.GuidProperty("Id"))
        Assert.Equal(id, CType(b.GenericProperty("Types", GetType(List(Of Guid))), List(Of Guid))(0))
        Assert.Equal("", b.StringProperty("Missing"))
        Assert.ThrowsAny(Of Exception)(Function() b.Int32Property("Missing"))
    End Sub

    ''' <summary>A package goes to XML and back as its own type with its values.</summary>
    <Fact>
    Public Sub PackageXmlRoundTrip()
        Dim mapping As New ServiceBridgeMappingItem() With {.LocalPort = 5900, .Host = "127.0.0.1", .RemotePort = 5901}
        Dim request As New ServiceBridgeCreateSessionRequest(New List(Of ServiceBridgeMappingItem) From {mapping}, IPAddress.Loopback)

        Dim read As Package = Nothing
        Assert.True(Package.TryDeserializeFromXml(request.SerializeToXml(), read))
        Dim copy As ServiceBridgeCreateSessionRequest = Assert.IsType(Of ServiceBridgeCreateSessionRequest)(read)
        Assert.Equal(IPAddress.Loopback, copy.TechIP)
        Assert.Equal(5901, copy.Mapping(0).RemotePort)
        Assert.Throws(Of PackageException)(Function() Package.TryDeserializeFromXml("", read))
    End Sub

    ''' <summary>
    ''' A package goes to base64 and back as its own type with its values; a base64 graph of any
    ''' other type is refused before it is built.
    ''' </summary>
    <Fact>
    Public Sub PackageBase64RoundTripBuildsOnlyPackageTypes()
        Dim mapping As New ServiceBridgeMappingItem() With {.LocalPort = 5900, .Host = "127.0.0.1", .RemotePort = 5901}
        Dim read As Package = Nothing
        Assert.True(Package.TryDeserializeFromBase64(New ServiceBridgeCreateSessionRequest(New List(Of ServiceBridgeMappingItem) From {mapping}, IPAddress.Loopback).SerializeToBase64(), read))
        Assert.Equal(5901, Assert.IsType(Of ServiceBridgeCreateSessionRequest)(read).Mapping(0).RemotePort)

        Dim other As New IO.MemoryStream()
        Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(other, New ForeignGraph())
        ForeignGraph.Built = False
        Assert.Throws(Of PackageException)(Function() Package.TryDeserializeFromBase64(Convert.ToBase64String(other.ToArray()), read))
        Assert.False(ForeignGraph.Built)
    End Sub

    <Serializable>
    Private Class ForeignGraph
        Public Shared Built As Boolean
        <Runtime.Serialization.OnDeserialized>
        Private Sub OnBuilt(ByVal context As Runtime.Serialization.StreamingContext)
            Built = True
        End Sub
    End Class

    ''' <summary>The server side answers a Void request with a Void response; other request types are refused.</summary>
    <Fact>
    Public Sub WebServiceAnswersVoid()
        Dim request As New RequestBase()
        Dim answer As Package = Nothing
        Assert.True(Package.TryDeserializeFromXml(New WebServiceHelperBase().Process(request.SerializeToXml()), answer))
        Dim response As VoidResponse = Assert.IsType(Of VoidResponse)(answer)
        Assert.True(response.Succeeded)
        Assert.Equal("1.0.0.0", response.WebServiceVersion)
        Assert.Contains(Guid.Empty, response.SupportedRequestTypes)

        request.RequestTypeID = Guid.NewGuid()
        Assert.Throws(Of PackageException)(Function() New WebServiceHelperBase().Process(request.SerializeToXml()))
    End Sub

    ''' <summary>Values set under one key read back under the same key and not under another.</summary>
    <Fact>
    Public Sub EncryptedHelperNeedsItsKey()
        Dim key As Byte() = Convert.FromBase64String("A1B2C3D4E5F60718293A4B5C6D7E8F90")
        Dim iv As Byte() = Convert.FromBase64String("09F8E7D6C5B4A3928170F6E5D4C3B2A1")
        Dim writer As New SymmetricEncryptedSerializationHelper(key, iv)
        writer.StringProperty("EncryptionTest") = "secret"
        Assert.DoesNotContain("secret", writer.SerializedData)

        Dim reader As New SymmetricEncryptedSerializationHelper(key, iv) With {.SerializedData = writer.SerializedData}
        Assert.Equal("secret", reader.StringProperty("EncryptionTest"))

        Dim wrong As New SymmetricEncryptedSerializationHelper(iv, key) With {.SerializedData = writer.SerializedData}
        Assert.Throws(Of PackageException)(Function() wrong.StringProperty("EncryptionTest"))
    End Sub

    <Fact>
    Public Sub GZipRoundTrip()
        Dim packed As String = GZipHelper.CompressToBase64("printer status ü")
        Assert.Equal("printer status ü", GZipHelper.DecompressFromBase64(packed))
        Assert.Equal("", GZipHelper.DecompressFromBase64("not base64!"))
    End Sub

    ''' <summary>XML that holds no package is no successful read.</summary>
    <Fact>
    Public Sub EmptyPackageListIsNoPackage()
        Dim writer As New IO.StringWriter()
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(List(Of Package)))
        serializer.Serialize(writer, New List(Of Package)())
        Dim read As Package = Nothing
        Assert.False(Package.TryDeserializeFromXml(writer.ToString(), read))
        Assert.Null(read)
    End Sub

    ''' <summary>A typed value that is Nothing, set or never stored, reads as Nothing again and again.</summary>
    <Fact>
    Public Sub MissingTypedValueReadsTwice()
        Dim helper As New SerializationHelperBase()
        helper.GenericProperty("Types", GetType(List(Of Guid))) = Nothing
        Assert.Null(helper.GenericProperty("Types", GetType(List(Of Guid))))
        Assert.Null(helper.GenericProperty("Missing", GetType(List(Of Guid))))
        Assert.Null(helper.GenericProperty("Missing", GetType(List(Of Guid))))
    End Sub

End Class
