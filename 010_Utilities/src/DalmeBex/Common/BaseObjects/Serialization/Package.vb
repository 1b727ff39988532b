Imports System.IO
Imports System.IO.Compression
Imports Utilities

Namespace DalmeBex.Common.BaseObjects.Serialization

    ''' <summary>
    ''' The XmlInclude list names the derived request and response types the XmlSerializer can write
    ''' and read in place of Package; a subclass left off it makes the XML methods fail, and that
    ''' failure is rethrown as PackageException.
    ''' </summary>
    <Serializable(), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.Activation.WebService.ActivationResponse)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.Activation.WebService.ActivationRequest)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.WebService.SecureRequest)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.WebService.RequestBase)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.Activation.WebService.DCAActivationRequest)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.Semaphore.SemaphoreDataStorage)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.WebService.ResponseBase)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.WebService.SecureResponse)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.WebService.VoidResponse)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.ServiceBridge.ServiceBridgeCreateSessionRequest)), _
    System.Xml.Serialization.XmlInclude(GetType(DalmeBex.Common.Communication.ServiceBridge.ServiceBridgeMappingItem)), _
    System.Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")> _
    Public Class Package

        ''' <summary>
        ''' Holds the package state that SerializedData reads and writes through, so each
        ''' constructor must set it before the property is used.
        ''' </summary>
        Protected _serializationHelper As SerializationHelperBase = Nothing

#Region " Constructors "

        ''' <summary>
        ''' InitializeCore and InitializeSettings run before the helper is built, so overrides can
        ''' prepare what a _getSerializationHelper override needs; defaults are applied last, once
        ''' the helper exists. These overridable calls reach subclass code before the subclass
        ''' constructor body has run.
        ''' </summary>
        Public Sub New()

            InitializeCore()
            InitializeSettings()
            _serializationHelper = _getSerializationHelper()
            _setDefaultPropertyValuesPackaged()

        End Sub

        ''' <summary>
        ''' Builds the helper from packageIn's SerializedData and skips
        ''' _setDefaultPropertyValuesPackaged, so the state comes only from packageIn; a Nothing
        ''' packageIn fails inside _getSerializationHelper and surfaces as PackageException.
        ''' </summary>
        Public Sub New(ByVal packageIn As Package)

            InitializeCore()
            InitializeSettings()
            _serializationHelper = _getSerializationHelper(packageIn)

        End Sub

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' First hook in both constructors; empty here.
        ''' </summary>
        Protected Overridable Sub InitializeCore()
        End Sub

        ''' <summary>
        ''' Subclasses override this to supply their own helper; any failure while building it
        ''' reaches the caller as PackageException with the cause as inner exception.
        ''' </summary>
        Protected Overridable Overloads Function _getSerializationHelper() As SerializationHelperBase

            Dim result As SerializationHelperBase = Nothing

            Try
                result = New SerializationHelperBase
                Return result
            Catch ex As Exception
                Throw New PackageException(My.Resources.EXCEPTION_SET_XML_FAIL, ex)
            End Try

        End Function

        Protected Overridable Overloads Function _getSerializationHelper(ByVal packageIn As Package) As SerializationHelperBase

            Dim result As SerializationHelperBase = Nothing

            Try
                result = New SerializationHelperBase(packageIn.SerializedData)
                Return result
            Catch ex As Exception
                Throw New PackageException(My.Resources.EXCEPTION_SET_XML_FAIL, ex)
            End Try

        End Function

        ''' <summary>
        ''' Second hook in both constructors, run before the helper exists.
        ''' </summary>
        Protected Overridable Sub InitializeSettings()
        End Sub

        ''' <summary>
        ''' Called only by the parameterless constructor, after the helper is set, so overrides may
        ''' write through SerializedData.
        ''' </summary>
        Protected Overridable Sub _setDefaultPropertyValuesPackaged()
        End Sub

#End Region

#Region " Properties "

        ' This constitutes all the properties (*Public and *Private) for this class.
        Public Property SerializedData() As String
            Get
                ' This public property is what the XmlSerializer writes; on read it is set after
                ' the parameterless constructor has created the helper. The protected helper field
                ' does not appear in the XML.
                Return _serializationHelper.SerializedData
            End Get
            Set(ByVal value As String)
                _serializationHelper.SerializedData = value
            End Set
        End Property

#End Region

#Region " Public Methods "

        Public Overridable Function SerializeToXml() As String
            Dim result As String = String.Empty

            Try
                ' Wrapping Me in a one-element list gives the XML an ArrayOfPackage root, the
                ' shape TryDeserializeFromXml expects.
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(List(Of Package)))
                Dim writer As System.IO.TextWriter = New System.IO.StringWriter()
                serializer.Serialize(writer, New List(Of Package) _
                    (New Package() {Me}))

                result = writer.ToString

                Return result

            Catch ex As Exception
                Throw New PackageException(My.Resources.EXCEPTION_SET_XML_FAIL & "The result was: ", ex)
            End Try

        End Function

        ''' <summary>
        ''' Bad input throws PackageException instead of returning False; False comes back only when
        ''' the list holds other than one item or that item is Nothing.
        ''' </summary>
        Public Overloads Shared Function TryDeserializeFromXml(ByVal inString As String, ByRef outPackage As Package) As Boolean

            Dim result As Boolean = False
            outPackage = Nothing
            Try

                ' The ArgumentNullException is caught below and rewrapped, so callers see
                ' PackageException for empty input too.
                If String.IsNullOrEmpty(inString) Then
                    Throw New ArgumentNullException(My.Resources.EXCEPTION_GET_XML_FAIL_EMPTY, My.Resources.DEBUG_BY_PASS_FILE_DESC_RESO)
                End If

                Dim serializer As New System.Xml.Serialization.XmlSerializer( _
                    GetType(List(Of Package)))

                ' With CheckCharacters off, characters outside the XML character range do not make
                ' the reader fail.
                Dim rdr As System.Xml.XmlReader = System.Xml.XmlReader.Create( _
                    New System.IO.StringReader(inString), _
                    New System.Xml.XmlReaderSettings() With {.CheckCharacters = False})
                Dim objs As List(Of Package) = CType(serializer.Deserialize(rdr), _
                    List(Of Package))

                ' An empty ArrayOfPackage gives Count 0, and two Package elements give Count 2;
                ' both return False with outPackage still Nothing.
                If objs.Count = 1 Then
                    outPackage = objs(0)
                    result = (outPackage IsNot Nothing)
                End If

                Return result
            Catch ex As Exception
                Throw New PackageException(My.Resources.EXCEPTION_GET_XML_FAIL_SERAILZE & "The string was: " & inString & ".", ex)
            End Try

        End Function

        ''' <summary>
        ''' BinaryFormatter writes fields, not properties, so the helper and any subclass fields
        ''' travel in the stream, which is then encoded as Base64.
        ''' </summary>
        Public Overridable Function SerializeToBase64() As String

            Dim result As String = String.Empty

            Try
                Dim serializer As System.Runtime.Serialization.IFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim ms As New MemoryStream()

                serializer.Serialize(ms, Me)

                result = System.Convert.ToBase64String(ms.ToArray())

                Return result

            Catch ex As Exception
                Throw New PackageException(My.Resources.EXCEPTION_SET_BINARY_FAIL, ex)
            End Try

        End Function

        Public Overloads Shared Function TryDeserializeFromBase64(ByVal inString As String, ByRef outPackage As Package) As Boolean

            Dim result As Boolean = False
            outPackage = Nothing
            Try

                If String.IsNullOrEmpty(inString) Then
                    Throw New ArgumentNullException(My.Resources.EXCEPTION_GET_XML_FAIL_EMPTY, My.Resources.DEBUG_BY_PASS_FILE_DESC_RESO)
                End If

                Dim deserializer As System.Runtime.Serialization.IFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' The binder is asked to resolve each type name in the stream, so a type it
                ' rejects stops deserialization.
                deserializer.Binder = New PackageBinder()
                ' Text that is not valid Base64 throws here and is rethrown as PackageException.
                Dim ms As New System.IO.MemoryStream(System.Convert.FromBase64String(inString))

                ' A stream whose root object is not a Package throws on this cast and is wrapped
                ' like every other failure.
                outPackage = CType(deserializer.Deserialize(ms), Package)

                ' True whenever no exception was raised.
                result = True
                Return result

            Catch ex As Exception
                Throw New PackageException(My.Resources.EXCEPTION_GET_BINARY_FAIL & "The string was: " & inString & ".", ex)
            End Try

        End Function

#End Region

        ''' <summary>
        ''' Lets the binary formatter build only the types a package is made of: this library's
        ''' own, and the base values and generic collections that they hold.
        ''' </summary>
        Private Class PackageBinder
            Inherits System.Runtime.Serialization.SerializationBinder

            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                ' With throwOnError True, a name that cannot be resolved throws here rather than
                ' returning Nothing.
                Dim result As Type = Type.GetType(typeName & ", " & assemblyName, True)
                If Not IsPackageType(result) Then
                    Throw New System.Runtime.Serialization.SerializationException(result.FullName)
                End If
                Return result
            End Function

            Private Shared Function IsPackageType(ByVal t As Type) As Boolean
                ' Arrays are judged by their element type, so Int32() passes because Int32 is
                ' primitive.
                If t.IsArray Then Return IsPackageType(t.GetElementType())
                ' Every type argument must pass; the generic type itself is then checked below.
                ' List(Of String) passes: String is listed and List lives in
                ' System.Collections.Generic of the assembly that defines Object.
                If t.IsGenericType Then
                    For Each argument As Type In t.GetGenericArguments()
                        If Not IsPackageType(argument) Then Return False
                    Next
                End If
                If t.Assembly Is GetType(Package).Assembly Then Return True
                ' A type from any other assembly, framework or not, is refused.
                If t.Assembly IsNot GetType(Object).Assembly Then Return False
                ' Within the core assembly, only primitives, enums, generic collection types and
                ' the six listed value and reference types are allowed.
                Return t.IsPrimitive OrElse t.IsEnum OrElse t.Namespace = GetType(List(Of )).Namespace OrElse _
                    Array.IndexOf(New Type() {GetType(Object), GetType(String), GetType(Date), GetType(Decimal), GetType(Guid), GetType(TimeSpan)}, t) >= 0
            End Function
        End Class

    End Class

End Namespace
