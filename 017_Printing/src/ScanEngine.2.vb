''' <summary>
''' Provides two small helpers. One reads the file version stamped on the running assembly, once, at
''' construction. The other holds SNMP query settings; each Execute call runs one SnmpSession that
''' pulls values through the resolver's GetValue and GetCount callbacks, returns the session's text,
''' or logs the failure and returns an empty string.
''' </summary>
Public Class AssemblyVersionInfo

    Private _version As System.Version

    Public Sub New()
        Dim fileInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' Built from the four file-version parts of the executing assembly's file, read once here
        ' and returned unchanged by Version.
        _version = New System.Version(fileInfo.FileMajorPart, fileInfo.FileMinorPart, fileInfo.FileBuildPart, fileInfo.FilePrivatePart)
    End Sub

    Public ReadOnly Property Version() As System.Version
        Get
            Return _version
        End Get
    End Property
End Class

Public Class SnmpQuery

    Private ReadOnly _active As Boolean
    Private ReadOnly _name As String
    Private ReadOnly _resolver As ValueResolver
    Private ReadOnly _community As String
    Private ReadOnly _host As String
    Private ReadOnly _useExtended As Boolean

    Private Shared ReadOnly Log As New Logger("cDebug.cls", "DCA")

    ''' <summary>
    ''' The community defaults to "public" when the caller passes none.
    ''' </summary>
    Public Sub New(ByVal active As Boolean, ByVal host As String, ByVal useExtended As Boolean, ByVal name As String, ByVal resolver As ValueResolver, Optional ByVal community As String = "public")
        _active = active
        _name = name
        _resolver = resolver
        _community = community
        _host = host
        _useExtended = useExtended
    End Sub

    Public Function Execute() As String
        Dim result As String = ""

        Try
            ' A new session is built on every call, so repeated Execute calls query the host
            ' again.
            Dim session As New SnmpSession(_host, _useExtended, New ReaderCallbacks.ValueGetter(AddressOf _resolver.GetValue), New ReaderCallbacks.CountGetter(AddressOf _resolver.GetCount), _community)
            session.Run()
            result &= session.ToString()

        Catch x As Exception
            Log.LogError("Cannot gather {0}", x.Message)
            Log.LogDebug(x.StackTrace)
            result = ""
        End Try

        Return result
    End Function


End Class
