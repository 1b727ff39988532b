Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects.Serialization

Namespace DalmeBex.Common.Communication.WebService

    ''' <summary>
    ''' A request package: the type of request it carries, as a Guid.
    ''' </summary>
    <Serializable()>
    <Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")>
    Public Class RequestBase
        Inherits Package

        Protected _strSharedKey As String = String.Empty

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal packageIn As Package)
            MyBase.New(packageIn)
        End Sub

        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()
            Me.RequestTypeID = Guid.Empty
        End Sub

        <XmlIgnore()>
        Public Overridable Property RequestTypeID() As Guid
            Get
                Return _serializationHelper.GuidProperty("RequestTypeID")
            End Get
            Set(ByVal value As Guid)
                _serializationHelper.GuidProperty("RequestTypeID") = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A response package: whether the request succeeded, its result code and a comment.
    ''' </summary>
    <Serializable()>
    <Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")>
    Public Class ResponseBase
        Inherits Package

        Protected _strSharedKey As String = String.Empty

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal packageIn As Package)
            MyBase.New(packageIn)
        End Sub

        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()
            Me.Succeeded = False
            Me.Result = WebServiceResultCodeEnum.NotDefined
            Me.ResultComment = String.Empty
        End Sub

        <XmlIgnore()>
        Public Overridable Property Succeeded() As Boolean
            Get
                Return _serializationHelper.BooleanProperty("Succeeded")
            End Get
            Set(ByVal value As Boolean)
                _serializationHelper.BooleanProperty("Succeeded") = value
            End Set
        End Property

        <XmlIgnore()>
        Public Overridable Property Result() As WebServiceResultCodeEnum
            Get
                Return CType(_serializationHelper.ByteProperty("Result"), WebServiceResultCodeEnum)
            End Get
            Set(ByVal value As WebServiceResultCodeEnum)
                _serializationHelper.ByteProperty("Result") = CByte(value)
            End Set
        End Property

        <XmlIgnore()>
        Public Overridable Property ResultComment() As String
            Get
                Return _serializationHelper.StringProperty("ResultComment")
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty("ResultComment") = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Request type ids beside those the request classes declare. The code holds no id for host
    ''' activation, so ActivateHost is this program's own.
    ''' </summary>
    Public NotInheritable Class RequestTypeEnum
        Public Const ActivateHost As String = "6E775709-1094-42C5-8784-894AAC1CD7F2"
    End Class

End Namespace
