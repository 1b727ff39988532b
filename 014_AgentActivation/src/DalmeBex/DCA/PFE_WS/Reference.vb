' Defines the SOAP client PFE_WS, the XML-serializable data types its calls send and receive, and
' AsyncCompletedEventArgs subclasses that hand back a call's result. Each client method packs its
' arguments into an object array and passes them to the inherited SoapHttpClientProtocol.Invoke.
' It then casts element 0 of the returned array to the declared type. XmlSerializer maps the data
' classes to and from XML elements by property name, and all of them share one XML namespace. Four
' operations return a WebResultOf wrapper whose Success, ErrorMessage and ErrorCode travel beside
' Result, and nothing here checks them, so callers must. The event-argument classes keep a raw
' results array; reading Result first throws for any stored error or cancellation, then casts
' element 0.
Imports Agent.Activation
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Global.DalmeBex.DCA.PFE_WS

    ''' <summary>
    ''' Carries an ID, a script and a run date, all as plain strings; arrays of it are what the
    ''' SemaphoreCommands event-argument classes return. SerializableAttribute lets runtime
    ''' serializers copy it through its private fields, while XmlSerializer works only through the
    ''' public properties. DebuggerStepThrough makes the debugger step over these accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class SEMAPHORE_COMMANDS

        ''' <summary>
        ''' Backing store of sID; XmlSerializer leaves the sID element out when this is Nothing.
        ''' </summary>
        Private sIDField As String

        Private sScriptField As String

        ''' <summary>
        ''' Kept as text, so whatever date format the server sends reaches callers unparsed and
        ''' unchanged; sorting or comparing run dates needs parsing by the caller first.
        ''' </summary>
        Private sRunDateField As String

        Public Property sID() As String
            Get
                Return Me.sIDField
            End Get
            Set
                Me.sIDField = value
            End Set
        End Property

        Public Property sScript() As String
            Get
                Return Me.sScriptField
            End Get
            Set
                Me.sScriptField = value
            End Set
        End Property

        Public Property sRunDate() As String
            Get
                Return Me.sRunDateField
            End Get
            Set
                Me.sRunDateField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Reports a connectivity check, with DatabaseConnection as a flag and GeneralErrorMessage and
    ''' DatabaseError as text; TestResultCompletedEventArgs returns one of these as its Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class TestResult

        Private generalErrorMessageField As String

        ''' <summary>
        ''' Boolean value type: when the element is missing from the XML the field keeps its default
        ''' False, so a missing flag reads the same as a failed connection.
        ''' </summary>
        Private databaseConnectionField As Boolean

        Private databaseErrorField As String

        Public Property GeneralErrorMessage() As String
            Get
                Return Me.generalErrorMessageField
            End Get
            Set
                Me.generalErrorMessageField = value
            End Set
        End Property

        Public Property DatabaseConnection() As Boolean
            Get
                Return Me.databaseConnectionField
            End Get
            Set
                Me.databaseConnectionField = value
            End Set
        End Property

        Public Property DatabaseError() As String
            Get
                Return Me.databaseErrorField
            End Get
            Set
                Me.databaseErrorField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Payload carried inside WebResultOfDca4ToPulseResponse from UpgradeToPulse. All data types
    ''' share one XmlType namespace; changing it on one type would stop its elements matching, and
    ''' XmlSerializer ignores unmatched elements, leaving every property at its default.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class Dca4ToPulseResponse

        Private pulseDownloadUrlField As String

        ''' <summary>
        ''' Whole seconds as an Integer; for example 300 means five minutes. An absent element
        ''' leaves 0 rather than Nothing, so absence and an explicit 0 cannot be told apart.
        ''' </summary>
        Private pulseInstallTimeoutInSecondsField As Integer

        ''' <summary>
        ''' Defaults to False like the other Boolean fields, so no element means no uninstall
        ''' request.
        ''' </summary>
        Private uninstallRequestedField As Boolean

        Public Property PulseDownloadUrl() As String
            Get
                Return Me.pulseDownloadUrlField
            End Get
            Set
                Me.pulseDownloadUrlField = value
            End Set
        End Property

        Public Property PulseInstallTimeoutInSeconds() As Integer
            Get
                Return Me.pulseInstallTimeoutInSecondsField
            End Get
            Set
                Me.pulseInstallTimeoutInSecondsField = value
            End Set
        End Property

        Public Property UninstallRequested() As Boolean
            Get
                Return Me.uninstallRequestedField
            End Get
            Set
                Me.uninstallRequestedField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Response wrapper of UpgradeToPulse. The client method returns it without checking Success,
    ''' and Result is Nothing whenever its element is absent, so callers test both Success and
    ''' Result themselves.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class WebResultOfDca4ToPulseResponse

        ''' <summary>
        ''' Typed Dca4ToPulseResponse, so its properties appear as child elements nested under the
        ''' Result element.
        ''' </summary>
        Private resultField As Dca4ToPulseResponse

        Private successField As Boolean

        Private errorMessageField As String

        ''' <summary>
        ''' 64-bit code; as a value type it reads 0 when the response has no ErrorCode element.
        ''' </summary>
        Private errorCodeField As Long

        Public Property Result() As Dca4ToPulseResponse
            Get
                Return Me.resultField
            End Get
            Set
                Me.resultField = value
            End Set
        End Property

        Public Property Success() As Boolean
            Get
                Return Me.successField
            End Get
            Set
                Me.successField = value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
            End Set
        End Property

        Public Property ErrorCode() As Long
            Get
                Return Me.errorCodeField
            End Get
            Set
                Me.errorCodeField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Install report sent as the second argument of UpgradeToPulse. Properties serialize in
    ''' declaration order, so reordering them changes the element order on the wire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class PulseInstallResponse

        Private edgeIdField As String

        ''' <summary>
        ''' Nullable so that no exit code stays distinct from exit code 0.
        ''' </summary>
        Private exitCodeField As System.Nullable(Of Integer)

        Private installDetailField As String

        Private serviceStatusField As String

        Private versionField As String

        Public Property EdgeId() As String
            Get
                Return Me.edgeIdField
            End Get
            Set
                Me.edgeIdField = value
            End Set
        End Property

        ''' <summary>
        ''' IsNullable True makes XmlSerializer write Nothing as an empty element marked xsi:nil
        ''' instead of leaving it out, and read such an element back as Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>  _
        Public Property ExitCode() As System.Nullable(Of Integer)
            Get
                Return Me.exitCodeField
            End Get
            Set
                Me.exitCodeField = value
            End Set
        End Property

        Public Property InstallDetail() As String
            Get
                Return Me.installDetailField
            End Get
            Set
                Me.installDetailField = value
            End Set
        End Property

        Public Property ServiceStatus() As String
            Get
                Return Me.serviceStatusField
            End Get
            Set
                Me.serviceStatusField = value
            End Set
        End Property

        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Migration input sent as the first argument of UpgradeToPulse: an instance identifier, a
    ''' hibernation period and an optional uninstall exit code.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class Dca4MigrationInfo

        Private instanceIdField As String

        ''' <summary>
        ''' Whole minutes as an Integer; for example 90 is an hour and a half. With no Specified
        ''' companion property, 0 is still written as an element.
        ''' </summary>
        Private hibernationInMinutesField As Integer

        Private uninstallExitCodeField As System.Nullable(Of Integer)

        Public Property InstanceId() As String
            Get
                Return Me.instanceIdField
            End Get
            Set
                Me.instanceIdField = value
            End Set
        End Property

        Public Property HibernationInMinutes() As Integer
            Get
                Return Me.hibernationInMinutesField
            End Get
            Set
                Me.hibernationInMinutesField = value
            End Set
        End Property

        ''' <summary>
        ''' Same nil handling as PulseInstallResponse.ExitCode, so a missing uninstall result stays
        ''' distinct from exit code 0 on the wire.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>  _
        Public Property UninstallExitCode() As System.Nullable(Of Integer)
            Get
                Return Me.uninstallExitCodeField
            End Get
            Set
                Me.uninstallExitCodeField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Wrapper SaveConfig returns. Result and Success are independent Booleans, both False by
    ''' default, so a response lacking either element reads as False for that one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class WebResultOfBoolean

        ''' <summary>
        ''' Defaults to False when the element is missing, like successField beside it.
        ''' </summary>
        Private resultField As Boolean

        Private successField As Boolean

        Private errorMessageField As String

        Private errorCodeField As Long

        Public Property Result() As Boolean
            Get
                Return Me.resultField
            End Get
            Set
                Me.resultField = value
            End Set
        End Property

        Public Property Success() As Boolean
            Get
                Return Me.successField
            End Get
            Set
                Me.successField = value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
            End Set
        End Property

        Public Property ErrorCode() As Long
            Get
                Return Me.errorCodeField
            End Get
            Set
                Me.errorCodeField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Wrapper GetConfig returns; Result is Nothing when the response carries no Result element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class WebResultOfString

        Private resultField As String

        Private successField As Boolean

        Private errorMessageField As String

        Private errorCodeField As Long

        Public Property Result() As String
            Get
                Return Me.resultField
            End Get
            Set
                Me.resultField = value
            End Set
        End Property

        Public Property Success() As Boolean
            Get
                Return Me.successField
            End Get
            Set
                Me.successField = value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
            End Set
        End Property

        Public Property ErrorCode() As Long
            Get
                Return Me.errorCodeField
            End Get
            Set
                Me.errorCodeField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One entry of the list FindUpdates returns. ProductId and ReleaseDate are value types that
    ''' XmlSerializer parses. Malformed GUID or date text makes the whole deserialization throw
    ''' rather than yield a partial object. A missing element leaves the type's default value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class UpdateInformation

        ''' <summary>
        ''' Parsed from its text form; unparseable text fails the whole response, not just this
        ''' entry.
        ''' </summary>
        Private productIdField As System.Guid

        ''' <summary>
        ''' Version is text, so ordering versions needs parsing first; as plain strings "10.0" sorts
        ''' before "9.0" because '1' precedes '9'.
        ''' </summary>
        Private versionField As String

        Private releaseDateField As Date

        Private changesField As String

        Private downloadFileNameField As String

        Private releaseTypeField As String

        Public Property ProductId() As System.Guid
            Get
                Return Me.productIdField
            End Get
            Set
                Me.productIdField = value
            End Set
        End Property

        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property

        Public Property ReleaseDate() As Date
            Get
                Return Me.releaseDateField
            End Get
            Set
                Me.releaseDateField = value
            End Set
        End Property

        Public Property Changes() As String
            Get
                Return Me.changesField
            End Get
            Set
                Me.changesField = value
            End Set
        End Property

        Public Property DownloadFileName() As String
            Get
                Return Me.downloadFileNameField
            End Get
            Set
                Me.downloadFileNameField = value
            End Set
        End Property

        Public Property ReleaseType() As String
            Get
                Return Me.releaseTypeField
            End Get
            Set
                Me.releaseTypeField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Wrapper FindUpdates returns. XmlSerializer leaves Result Nothing when its element is missing
    ''' and gives an empty array when the element has no entries, so callers check for Nothing
    ''' before looping.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class WebResultOfUpdateInformationCollection

        Private resultField() As UpdateInformation

        Private successField As Boolean

        Private errorMessageField As String

        Private errorCodeField As Long

        Public Property Result() As UpdateInformation()
            Get
                Return Me.resultField
            End Get
            Set
                Me.resultField = value
            End Set
        End Property

        Public Property Success() As Boolean
            Get
                Return Me.successField
            End Get
            Set
                Me.successField = value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
            End Set
        End Property

        Public Property ErrorCode() As Long
            Get
                Return Me.errorCodeField
            End Get
            Set
                Me.errorCodeField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' SOAP client of the server's Main.asmx, with the operations the agent calls. UpdateService
    ''' sets its URL from the settings.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="PFE_WSSoap", [Namespace]:="http://tempuri.org/PFE_WS/Main")>  _
    Public Class PFE_WS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sends one string and returns one string. The SOAPAction and the request and response
        ''' namespaces in the attribute must match what the server expects, or the call is not
        ''' routed to this operation.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/PFE_WS/Main/DetailedUpload", RequestNamespace:="http://tempuri.org/PFE_WS/Main", ResponseNamespace:="http://tempuri.org/PFE_WS/Main")>  _
        Public Function DetailedUpload(ByVal transmission As String) As String
            ' Invoke finds the serialization mapping by the name string, so it must equal this
            ' method's name. It writes the arguments in array order as elements named after the
            ' parameters and blocks until a response or the inherited Timeout. It returns the
            ' response values as an array whose element 0 is the return value. A SOAP fault is
            ' thrown as SoapException and a transport failure as WebException.
            Return CType(Me.Invoke("DetailedUpload", New Object() {transmission})(0), String)
        End Function

        ''' <summary>
        ''' fileData travels as base64 text inside the XML, which grows it by about a third: every 3
        ''' bytes become 4 characters, so a 3 MB file is sent as roughly 4 MB of text.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/PFE_WS/Main/UploadByteStreamDCA4", RequestNamespace:="http://tempuri.org/PFE_WS/Main", ResponseNamespace:="http://tempuri.org/PFE_WS/Main")>  _
        Public Function UploadByteStreamDCA4(ByVal fileName As String, <XmlElement(DataType:="base64Binary")> ByVal fileData() As Byte, ByVal version As String) As Boolean
            ' The whole byte array and its base64 text are held in memory together while the
            ' request is serialized.
            Return CType(Me.Invoke("UploadByteStreamDCA4", New Object() {fileName, fileData, version})(0), Boolean)
        End Function

        ''' <summary>
        ''' GetConfig and SaveConfig take the same instanceId and config strings but return
        ''' different wrappers: a string result here, a Boolean one from SaveConfig.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/PFE_WS/Main/GetConfig", RequestNamespace:="http://tempuri.org/PFE_WS/Main", ResponseNamespace:="http://tempuri.org/PFE_WS/Main")>  _
        Public Function GetConfig(ByVal instanceId As String, ByVal config As String) As WebResultOfString
            Return CType(Me.Invoke("GetConfig", New Object() {instanceId, config})(0), WebResultOfString)
        End Function

        <SoapDocumentMethod("http://tempuri.org/PFE_WS/Main/SaveConfig", RequestNamespace:="http://tempuri.org/PFE_WS/Main", ResponseNamespace:="http://tempuri.org/PFE_WS/Main")>  _
        Public Function SaveConfig(ByVal instanceId As String, ByVal config As String) As WebResultOfBoolean
            ' The wrapper is returned exactly as received; nothing here checks Success or reacts
            ' to ErrorCode.
            Return CType(Me.Invoke("SaveConfig", New Object() {instanceId, config})(0), WebResultOfBoolean)
        End Function

        ''' <summary>
        ''' The application name and version go out as plain strings; this client does no version
        ''' comparison of its own.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/PFE_WS/Main/FindUpdates", RequestNamespace:="http://tempuri.org/PFE_WS/Main", ResponseNamespace:="http://tempuri.org/PFE_WS/Main")>  _
        Public Function FindUpdates(ByVal application As String, ByVal version As String) As WebResultOfUpdateInformationCollection
            Return CType(Me.Invoke("FindUpdates", New Object() {application, version})(0), WebResultOfUpdateInformationCollection)
        End Function

        ''' <summary>
        ''' Serializes two complex objects as elements named info and install, each holding the
        ''' child elements of that object's public properties.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/PFE_WS/Main/UpgradeToPulse", RequestNamespace:="http://tempuri.org/PFE_WS/Main", ResponseNamespace:="http://tempuri.org/PFE_WS/Main")>  _
        Public Function UpgradeToPulse(ByVal info As Dca4MigrationInfo, ByVal install As PulseInstallResponse) As WebResultOfDca4ToPulseResponse
            Return CType(Me.Invoke("UpgradeToPulse", New Object() {info, install})(0), WebResultOfDca4ToPulseResponse)
        End Function
    End Class

End Namespace
''' <summary>
''' Event data for an asynchronous call whose result is an array of SEMAPHORE_COMMANDS; the
''' constructor stores the raw results array and Result casts element 0 only when read.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class SemaphoreCommandsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    ''' <summary>
    ''' Response values as delivered to the constructor; element 0 is the call's return value.
    ''' </summary>
    Private results() As Object

    ''' <summary>
    ''' Friend, so only code in this assembly creates instances; exception, cancelled and userState
    ''' go to AsyncCompletedEventArgs, which exposes them as Error, Cancelled and UserState.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As DalmeBex.DCA.PFE_WS.SEMAPHORE_COMMANDS()
        Get
            ' Throws before any cast: a TargetInvocationException wrapping Error when the call
            ' failed, or InvalidOperationException when it was cancelled, so a failed call never
            ' yields a misleading Nothing.
            Me.RaiseExceptionIfNecessary
            ' CType to an array type passes Nothing through as Nothing, while an element of any
            ' other type throws InvalidCastException.
            Return CType(Me.results(0),DalmeBex.DCA.PFE_WS.SEMAPHORE_COMMANDS())
        End Get
    End Property
End Class

''' <summary>
''' Same Result type and behaviour as SemaphoreCommandsCompletedEventArgs, but a distinct type, so
''' the two are not interchangeable as handler parameters.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class SemaphoreCommandsListCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As DalmeBex.DCA.PFE_WS.SEMAPHORE_COMMANDS()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),DalmeBex.DCA.PFE_WS.SEMAPHORE_COMMANDS())
        End Get
    End Property
End Class

''' <summary>
''' Result casts element 0 to Boolean; in Visual Basic, converting Nothing to Boolean gives False,
''' so a missing value reads as False rather than throwing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class BooleanCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Result is the whole WebResultOfUpdateInformationCollection wrapper, not just its array, so
''' Success and ErrorCode still need checking after RaiseExceptionIfNecessary passes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class UpdateInformationCollectionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As DalmeBex.DCA.PFE_WS.WebResultOfUpdateInformationCollection
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),DalmeBex.DCA.PFE_WS.WebResultOfUpdateInformationCollection)
        End Get
    End Property
End Class

''' <summary>
''' Two layers of error reporting apply here: the inherited Error property for a call that failed,
''' and the WebResultOfString wrapper's Success and ErrorMessage for one that completed.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class StringResultCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As DalmeBex.DCA.PFE_WS.WebResultOfString
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),DalmeBex.DCA.PFE_WS.WebResultOfString)
        End Get
    End Property
End Class

''' <summary>
''' Counterpart for WebResultOfBoolean, the wrapper SaveConfig returns; Result is Nothing if element
''' 0 was Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class BooleanWebResultCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As DalmeBex.DCA.PFE_WS.WebResultOfBoolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),DalmeBex.DCA.PFE_WS.WebResultOfBoolean)
        End Get
    End Property
End Class

''' <summary>
''' Returns element 0 as a plain String, the same shape DetailedUpload returns; a Nothing element
''' stays Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class StringCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As String
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

''' <summary>
''' Behaves exactly like BooleanCompletedEventArgs and BooleanFlagCompletedEventArgs, but each is a
''' separate type, so an event declared with one needs handlers taking exactly that type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class BooleanValueCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Another Boolean variant; as with the others, a cancelled call throws from Result rather than
''' returning False.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class BooleanFlagCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Same behaviour as StringCompletedEventArgs, under a separate type name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class StringValueCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As String
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

''' <summary>
''' Delivers the UpgradeToPulse wrapper; after reading Result, a caller checks the wrapper's Success
''' before using its Dca4ToPulseResponse, which may itself be Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class Dca4ToPulseWebResultCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As DalmeBex.DCA.PFE_WS.WebResultOfDca4ToPulseResponse
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),DalmeBex.DCA.PFE_WS.WebResultOfDca4ToPulseResponse)
        End Get
    End Property
End Class

''' <summary>
''' Delivers a TestResult; reading Result on a failed or cancelled call throws instead of returning
''' one.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class TestResultCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As DalmeBex.DCA.PFE_WS.TestResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),DalmeBex.DCA.PFE_WS.TestResult)
        End Get
    End Property
End Class

''' <summary>Event data of the handlers ChangeNotifiedHandler and ErrorRaisedHandler take.</summary>
Public Class ChangeEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    ''' <summary>
    ''' Only the base fields are filled and no result array is kept, so these arguments report
    ''' completion, error and cancellation but never a return value.
    ''' </summary>
    Friend Sub New(ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
    End Sub
End Class

''' <summary>
''' Built the same way as ChangeEventArgs, with an exception, a cancelled flag and user state but no
''' result; whether an error is present is read from the inherited Error property.
''' </summary>
Public Class ErrorEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Friend Sub New(ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
    End Sub
End Class
