Imports System.Net
Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects.Serialization

Namespace DalmeBex.Common.Communication.ServiceBridge
    ''' <summary>
    ''' Request to open a remote-support session, carrying the port mapping list and the
    ''' technician's address.
    ''' </summary>
    <Serializable()> _
    Public Class ServiceBridgeCreateSessionRequest
        Inherits WebService.RequestBase

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Builds the request from an existing Package; the base constructor decides what is taken
        ''' from source.
        ''' </summary>
        Public Sub New(ByVal source As Package)
            MyBase.new(source)
        End Sub

        ''' <summary>
        ''' Mapping and techIp are assigned after the base constructor, so they take the place of
        ''' the defaults.
        ''' </summary>
        Public Sub New(ByVal mapping As List(Of ServiceBridgeMappingItem), ByVal techIp As IPAddress)
            ' Runs the base setup first, so the assignments below replace the default empty list
            ' and IPAddress.None.
            MyBase.New()
            ' VB names are case-insensitive, so Me is needed to reach the property instead of the
            ' mapping parameter; passing Nothing replaces the empty default list with Nothing.
            Me.Mapping = mapping
            Me.TechIP = techIp
        End Sub

#Region " _setDefaultPropertyValuesPackaged "
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()
            ' A fresh empty list for each request, so Mapping is not Nothing by default and
            ' instances never share one list.
            Mapping = New List(Of ServiceBridgeMappingItem)
            TechIP = IPAddress.None
        End Sub
#End Region

#Region " Mapping "
        <XmlIgnore()> _
        Public Overridable Property [Mapping]() As List(Of ServiceBridgeMappingItem)
            Get
                ' Stored through the helper under the key "Mapping" with its list type, like the
                ' other properties.
                Return _serializationHelper.GenericProperty("Mapping", GetType(List(Of ServiceBridgeMappingItem)))
            End Get
            Set(ByVal value As List(Of ServiceBridgeMappingItem))
                _serializationHelper.GenericProperty("Mapping", GetType(List(Of ServiceBridgeMappingItem))) = value
            End Set
        End Property
#End Region

#Region " TechIP "
        <XmlIgnore()> _
        Public Overridable Property [TechIP]() As IPAddress
            Get
                Return _serializationHelper.IPAddressProperty("TechIP")
            End Get
            Set(ByVal value As IPAddress)
                _serializationHelper.IPAddressProperty("TechIP") = value
            End Set
        End Property
#End Region

    End Class
End Namespace
