' Defines the reply to a void request, reporting the service version and the list of request type
' IDs the service supports. Both values are kept in the serialization helper rather than in
' fields.
Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication.Semaphore.WebService


Namespace DalmeBex.Common.Communication.WebService

    <Serializable()>
    <Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")>
    Public Class VoidResponse
        Inherits ResponseBase


        '***************************************************************************************************
        '   Methods
        '***************************************************************************************************
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Wraps an already parsed response; WebServiceProxiHelperBase.Void uses it after casting
        ''' the deserialized Package to this type.
        ''' </summary>
        Public Sub New(ByVal responseIn As VoidResponse)
            MyBase.New(responseIn)
        End Sub

        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            '   Call base method.
            MyBase._setDefaultPropertyValuesPackaged()

            '   Temp Hack
            Me.WebServiceVersion = "1.0.0.0"
            ' Together with the version default above, a new response starts with an empty list
            ' rather than Nothing until the server's _void overwrites both values.
            Me.SupportedRequestTypes = New List(Of Guid)
        End Sub

        '   WebServiceVersion
        '-----------------------------------------------------------------------------------------------
        <XmlIgnore()>
        Public Overridable Property WebServiceVersion() As String
            Get
                ' XmlIgnore keeps XmlSerializer from writing this property directly; its value
                ' travels inside the helper's data instead.
                Return _serializationHelper.StringProperty("WebServiceVersion")
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty("WebServiceVersion") = value
            End Set
        End Property

        '   SupportedRequestTypes
        '-----------------------------------------------------------------------------------------------
        <XmlIgnore()>
        Public Overridable Property SupportedRequestTypes() As List(Of Guid)
            Get
                ' The helper is asked for a List(Of Guid) by name and type, and the result is cast
                ' back. A stored value of another type would make the cast fail.
                Return CType(_serializationHelper.GenericProperty("SupportedRequestTypes", GetType(List(Of Guid))), List(Of Guid))
            End Get
            Set(ByVal value As List(Of Guid))
                _serializationHelper.GenericProperty("SupportedRequestTypes", GetType(List(Of Guid))) = value
            End Set
        End Property

    End Class
End Namespace
