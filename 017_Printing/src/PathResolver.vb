Partial Public Class PathResolver
    Private _objectId As String = ""
    Private _description As String = ""
    Private _hostName As String = ""
    Private _enterpriseIds As New List(Of Integer)
    Private _enabledOptions As New List(Of String)

    ''' <summary>
    ''' Reads the device's identity once: its system object id, description and name, the
    ''' enterprise number in the object id, and the descriptions of its installed devices.
    ''' </summary>
    Private Sub ReadIdentity(ByVal host As String, ByVal community As String, ByVal port As Integer, ByVal queryClient As ValueResolver)
        Try
            _objectId = If(queryClient.GetValue(host, "1.3.6.1.2.1.1.2.0", community, port, False, False, False, False), "")
            _description = If(queryClient.GetValue(host, "1.3.6.1.2.1.1.1.0", community, port, False, False, False, False), "")
            _hostName = If(queryClient.GetValue(host, "1.3.6.1.2.1.1.5.0", community, port, False, False, False, False), "")
            Dim parts As String() = _objectId.TrimStart("."c).Split("."c)
            Dim enterpriseId As Integer
            If parts.Length > 6 AndAlso String.Join(".", parts, 0, 6) = "1.3.6.1.4.1" AndAlso Integer.TryParse(parts(6), enterpriseId) Then
                _enterpriseIds.Add(enterpriseId)
            End If
            _enabledOptions.AddRange(queryClient.WalkValues(host, "1.3.6.1.2.1.25.3.2.1.3", community, port, False, False).Values)
        Catch
        End Try
    End Sub

    Public ReadOnly Property ObjectId() As String
        Get
            Return _objectId
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property HostName() As String
        Get
            Return _hostName
        End Get
    End Property

    Public ReadOnly Property EnterpriseIds() As List(Of Integer)
        Get
            Return _enterpriseIds
        End Get
    End Property

    Public ReadOnly Property EnabledOptions() As List(Of String)
        Get
            Return _enabledOptions
        End Get
    End Property
End Class
