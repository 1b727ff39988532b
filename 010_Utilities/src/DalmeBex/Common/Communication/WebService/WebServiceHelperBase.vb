' Server-side dispatcher for packaged requests. Process turns an XML string into a Package and
' hands the RequestBase to _processRequest, which picks a handler by RequestTypeID; the returned
' ResponseBase is then serialized back to XML. Only the void type is handled here, and _void
' answers it with a VoidResponse listing the version and supported types. _processRequest, _void
' and _version are overridable, so a subclass can add handlers or change the reply. Every failure
' along the path ends up as a PackageException raised by Process.
Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication
Imports DalmeBex.Common.Communication.Semaphore.WebService
Imports Utilities


Namespace DalmeBex.Common.Communication.WebService

    <Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")>
    Public Class WebServiceHelperBase

        '***************************************************************************************************
        '   Const strings.
        '***************************************************************************************************
        Public Const requestTypeID_Void As String = "00000000-0000-0000-0000-000000000000"


        '***************************************************************************************************
        '   Methods
        '***************************************************************************************************
        Public Sub New()
        End Sub

        Public Shared ReadOnly Property SupportedRequestTypes() As List(Of Guid)
            Get
                ' Each call returns a new list, so callers such as
                ' SecureRequest.SupportedRequestTypes can append to it without changing later
                ' results.
                Dim requestTypes As New List(Of Guid)

                '   Void is supported by all versions.
                requestTypes.Add(New Guid(requestTypeID_Void))

                Return requestTypes
            End Get
        End Property

        Public Overridable Function Process(ByVal strRequest As String) As String
            Dim strReturn As String = String.Empty
            Dim packageRequest As Package = Nothing
            Dim requestObject As RequestBase = Nothing
            Dim responseObject As ResponseBase = Nothing

            Try
                '   Deserialize request into object.
                If Package.TryDeserializeFromXml(strRequest, packageRequest) Then
                    ' TryCast yields Nothing when the package is not a RequestBase.
                    ' _processRequest then fails on the type lookup, and the error comes back
                    ' wrapped.
                    requestObject = TryCast(packageRequest, RequestBase)

                    '   Process request.
                    responseObject = _processRequest(requestObject)

                    '   Serialize response.
                    If Not responseObject Is Nothing Then
                        ' A Nothing response, which _processRequest returns for unknown types,
                        ' becomes the "No response object" error instead of an empty reply.
                        strReturn = responseObject.SerializeToXml()

                    Else
                        Throw New PackageException("No response object was created. ")
                    End If

                    Return strReturn
                Else
                    Throw New PackageException("Unable to parse request string. ")
                End If
            Catch ex As Exception
                ' This also catches the PackageExceptions raised inside the Try, so callers always
                ' receive this outer wrapper, with the original error as its inner exception.
                Throw New PackageException("Error in WebServiceBase.Invoke: '" & strRequest & ". ", ex)
            End Try
        End Function
        Protected Overridable Function _processRequest(ByVal request As RequestBase) As ResponseBase
            Dim response As ResponseBase = Nothing

            Try
                ' Case compares Guid values, so an unlisted ID falls to Case Else and leaves
                ' response as Nothing.
                Select Case request.RequestTypeID
                    '   Void -> Supported by all versions of Semaphore.
                    Case New Guid(requestTypeID_Void)
                        response = _void(request)

                        '   Unrecognized request type.
                    Case Else

                End Select

                Return response
            Catch ex As Exception
                Throw New PackageException("Unable to process Request. ", ex)
            End Try
        End Function


        '===============================================================================================
        '   Request Type Methods
        '===============================================================================================

        '   Void - Does nothing. Used to check if the web service is available and to check what
        '          functionality is available.
        '-----------------------------------------------------------------------------------------------
        Protected Overridable ReadOnly Property _version() As String
            Get
                ' Version reported by _void; a subclass can override it to report its own.
                Return "1.0.0.0"
            End Get
        End Property

        Protected Overridable Function _void(ByVal request As RequestBase) As ResponseBase
            Dim response As VoidResponse = Nothing

            Try
                response = New VoidResponse()

                '   Set response values here.
                response.WebServiceVersion = _version
                ' SupportedRequestTypes is Shared and therefore not overridable. A subclass that
                ' supports more types must override _void to report them.
                response.SupportedRequestTypes = SupportedRequestTypes
                ' Success is set only after both values are assigned. An exception before this
                ' point is rethrown rather than returned as a failed response.
                response.Succeeded = True

                Return response
            Catch ex As Exception
                Throw New PackageException("Unable to process void Request. ", ex)
            End Try
        End Function

    End Class
End Namespace
