Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects.Serialization

Namespace DalmeBex.Common.Communication.ServiceBridge
    ''' <summary>
    ''' One port mapping of a remote-support session: a local port forwarded to a port of a host.
    ''' </summary>
    <Serializable()> _
    Public Class ServiceBridgeMappingItem
        Inherits Package

        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()
            LocalPort = 0
            Host = String.Empty
            RemotePort = 0
        End Sub

        <XmlIgnore()> _
        Public Overridable Property LocalPort() As Integer
            Get
                Return _serializationHelper.Int32Property("LocalPort")
            End Get
            Set(ByVal value As Integer)
                _serializationHelper.Int32Property("LocalPort") = value
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property Host() As String
            Get
                Return _serializationHelper.StringProperty("Host")
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty("Host") = value
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property RemotePort() As Integer
            Get
                Return _serializationHelper.Int32Property("RemotePort")
            End Get
            Set(ByVal value As Integer)
                _serializationHelper.Int32Property("RemotePort") = value
            End Set
        End Property
    End Class
End Namespace
