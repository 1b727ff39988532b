Namespace My.Resources

    ''' <summary>The strings of Resources.resx.</summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property EXCEPTION_SET_XML_FAIL() As String
            Get
                Return ResourceManager.GetString("EXCEPTION_SET_XML_FAIL")
            End Get
        End Property

        Friend ReadOnly Property EXCEPTION_GET_XML_FAIL_EMPTY() As String
            Get
                Return ResourceManager.GetString("EXCEPTION_GET_XML_FAIL_EMPTY")
            End Get
        End Property

        Friend ReadOnly Property EXCEPTION_GET_XML_FAIL_SERAILZE() As String
            Get
                Return ResourceManager.GetString("EXCEPTION_GET_XML_FAIL_SERAILZE")
            End Get
        End Property

        Friend ReadOnly Property EXCEPTION_SET_BINARY_FAIL() As String
            Get
                Return ResourceManager.GetString("EXCEPTION_SET_BINARY_FAIL")
            End Get
        End Property

        Friend ReadOnly Property EXCEPTION_GET_BINARY_FAIL() As String
            Get
                Return ResourceManager.GetString("EXCEPTION_GET_BINARY_FAIL")
            End Get
        End Property

        Friend ReadOnly Property DEBUG_BY_PASS_FILE_DESC_RESO() As String
            Get
                Return ResourceManager.GetString("DEBUG_BY_PASS_FILE_DESC_RESO")
            End Get
        End Property

    End Module

End Namespace
