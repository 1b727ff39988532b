Imports System.Xml.Serialization
Imports DalmeBex.Common.Communication.WebService

Namespace DalmeBex.Common.Communication.Semaphore.WebService
    ''' <summary>
    ''' Reports one command's status change back to the server.
    ''' </summary>
    <Serializable()> _
    Public Class SemaphoreRequest_ReportCommandStatus
        Inherits SemaphoreRequest

        ''' <summary>
        ''' Parameterless constructor; XmlSerializer needs a public one of these to rebuild the
        ''' request.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passes the auth key and token to the base, so callers can send without setting them
        ''' afterwards.
        ''' </summary>
        Public Sub New(ByVal authKey As String, ByVal authToken As String)
            MyBase.New(authKey, authToken)
        End Sub

        ''' <summary>
        ''' Builds from an existing SecureRequest plus new credentials; what is taken from source is
        ''' decided by the base constructor.
        ''' </summary>
        Public Sub New(ByVal source As SecureRequest, ByVal authKey As String, ByVal authToken As String)
            MyBase.New(source, authKey, authToken)
        End Sub

#Region " _setDefaultPropertyValuesPackaged "
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            ' The base defaults run first, so this class only adds its own four values on top.
            MyBase._setDefaultPropertyValuesPackaged()
            ' Guid.Empty means no command is set; the Id must be filled in before sending.
            CommandID = Guid.Empty
            ' NotDefined is the starting status; a real status must be set before reporting.
            CommandStatusID = SemaphoreCommandStatusEnum.NotDefined
            ' Starts as an empty string rather than Nothing, so readers of Message need no null
            ' check.
            Message = String.Empty
            ' Stamped in UTC when the object is built, not when sent. Set it explicitly if the
            ' status changed at another moment.
            StatusChangeTime = Date.UtcNow
        End Sub
#End Region

#Region " CommandID "
        ''' <summary>
        ''' XmlIgnore stops XmlSerializer from writing this property itself; the value is held by
        ''' _serializationHelper under the key "CommandID", and the getter and setter must use the
        ''' same key.
        ''' </summary>
        <XmlIgnore()> _
        Public Overridable Property [CommandID]() As Guid
            Get
                Return _serializationHelper.GuidProperty("CommandID")
            End Get
            Set(ByVal value As Guid)
                _serializationHelper.GuidProperty("CommandID") = value
            End Set
        End Property
#End Region

#Region " CommandStatusID "
        <XmlIgnore()> _
        Public Overridable Property [CommandStatusID]() As SemaphoreCommandStatusEnum
            Get
                ' GenericProperty is given the enum type and hands back an Object, so CType
                ' converts it to SemaphoreCommandStatusEnum.
                Return CType(_serializationHelper.GenericProperty("CommandStatusID", GetType(SemaphoreCommandStatusEnum)), SemaphoreCommandStatusEnum)
            End Get
            Set(ByVal value As SemaphoreCommandStatusEnum)
                _serializationHelper.GenericProperty("CommandStatusID", GetType(SemaphoreCommandStatusEnum)) = value
            End Set
        End Property
#End Region

#Region " Message "
        <XmlIgnore()> _
        Public Overridable Property [Message]() As String
            Get
                ' Like the other properties, this reads through the helper under its own name key
                ' rather than from a field.
                Return _serializationHelper.StringProperty("Message")
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty("Message") = value
            End Set
        End Property
#End Region

#Region " StatusChangeTime "
        <XmlIgnore()> _
        Public Overridable Property [StatusChangeTime]() As DateTime
            Get
                Return _serializationHelper.DateTimeProperty("StatusChangeTime")
            End Get
            Set(ByVal value As DateTime)
                _serializationHelper.DateTimeProperty("StatusChangeTime") = value
            End Set
        End Property
#End Region

    End Class
End Namespace
