' Client-side wrapper around a generated SOAP proxy that is called through reflection instead of a
' typed method. The constructor checks that the proxy exposes a public Process method taking one
' String and returning String, then sets the proxy's URL, timeout and web proxy. Process
' serializes a RequestBase to XML, invokes that method on the proxy and returns the raw XML reply.
' Void builds a request of the void type, sends it through the overridable Process, and parses the
' reply into a VoidResponse.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects
Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication
Imports DalmeBex.Common.Communication.Semaphore.WebService
Imports System.Reflection
Imports Utilities


Namespace DalmeBex.Common.Communication.WebService

    <Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")>
    Public Class WebServiceProxiHelperBase

        '***************************************************************************************************
        '   Fields
        '***************************************************************************************************
        Protected _proxi As SoapHttpClientProtocol = Nothing


        '***************************************************************************************************
        '   Methods
        '***************************************************************************************************
        Protected Sub New()
        End Sub
        Public Sub New(ByVal proxi As SoapHttpClientProtocol, ByVal url As String, ByVal timeoutIn As Integer, ByVal proxySettingsIn As ProxyHelper.ProxySettings)

            Try
                ' _validateProxi throws for a null proxy and returns False when no matching
                ' Process method exists. Both cases end in the PackageException raised by this
                ' constructor.
                If _validateProxi(proxi) Then
                    ' _proxi is assigned only here; the protected constructor leaves it Nothing,
                    ' and Process then fails when it looks up the method.
                    _proxi = proxi
                    _proxi.Url = url
                    ' SoapHttpClientProtocol.Timeout is measured in milliseconds, so timeoutIn is
                    ' taken in that unit.
                    _proxi.Timeout = timeoutIn
                    _proxi.Proxy = ProxyHelper.GetWebProxy(_proxi, proxySettingsIn)
                Else
                    Throw New PackageException("Proxi instance validation failed. ")
                End If
            Catch ex As Exception
                ' Wraps every constructor error, including the validation failure above, so
                ' callers see one exception type whose message names the concrete class.
                Throw New PackageException("Unable to create an instance of " & Me.GetType.FullName & ". ", ex)
            End Try
        End Sub

        Protected Overridable Function Process(ByVal request As RequestBase) As String
            Dim strReturn As String = String.Empty

            Try
                Dim processMethodInfo As MethodInfo = _getProcessMethod(_proxi)
                ' The method is looked up again on each call. The proxy receives the request's
                ' XML, and its String result is returned unchanged. Errors thrown by the invoked
                ' method arrive wrapped by reflection and are wrapped once more here.
                strReturn = CStr(processMethodInfo.Invoke(_proxi, New Object() {request.SerializeToXml()}))

                Return strReturn
            Catch ex As Exception
                Throw New PackageException("Unable to process request. ", ex)
            End Try
        End Function
        Protected Shared Function _getProcessMethod(ByVal proxi As SoapHttpClientProtocol) As MethodInfo
            Dim processMethod As MethodInfo = Nothing

            Try
                If proxi Is Nothing Then
                    Throw New ArgumentNullException("proxi", "web Service Proxi cannot be null. ")
                End If

                '   Get Process method.
                Dim proxiType As Type = proxi.GetType
                ' GetMethods with no arguments returns public instance and static methods,
                ' including inherited ones. A match needs the name Process, public access, a
                ' String return and exactly one String parameter.
                Dim methodInfoArray As MethodInfo() = proxiType.GetMethods

                '   Search methods for a Process method that we can use.
                For Each method As MethodInfo In methodInfoArray
                    '   Check method name.
                    If method.Name = "Process" And method.IsPublic And method.ReturnType Is GetType(String) Then
                        '   Get method parameters.
                        Dim parameters As ParameterInfo() = method.GetParameters
                        '   Check parameters for a signature that we can use.
                        If parameters.Length = 1 Then
                            If parameters(0).ParameterType Is GetType(String) Then
                                '   This is the method we're looking for, set the return value and exit the for.
                                processMethod = method
                                ' The first match found is used; if none matches, the loop ends
                                ' and Nothing is returned.
                                Exit For
                            End If
                        End If
                    End If
                Next

                Return processMethod
            Catch ex As Exception
                ' Both the null-proxy error and reflection errors are rethrown as a
                ' PackageException with this message.
                Throw New PackageException("Error looking for Process method of Web Service Proxi instance. ")
            End Try
        End Function

        Protected Function _validateProxi(ByVal proxi As SoapHttpClientProtocol) As Boolean
            Dim isValid As Boolean = False

            Try
                If proxi Is Nothing Then
                    Throw New ArgumentNullException("proxi", "web Service Proxi cannot be null. ")
                Else
                    ' A proxy counts as valid only when _getProcessMethod finds a usable method; a
                    ' null proxy throws instead of returning False.
                    If _getProcessMethod(proxi) IsNot Nothing Then
                        isValid = True
                    End If
                End If

                Return isValid
            Catch ex As Exception
                Throw New PackageException("Error validating Web Service Proxi. ")
            End Try
        End Function


        '===============================================================================================
        '   Request Type Methods
        '===============================================================================================

        '   Void - Does nothing. Used to check if the web service is available and to check what
        '          functionality is available.
        '-----------------------------------------------------------------------------------------------
        Public Overridable Function Void() As VoidResponse
            Dim packageResponse As Package = Nothing
            Dim response As VoidResponse = Nothing

            Try
                Dim voidRequest As New RequestBase()
                ' Only the type ID is set on the request here.
                voidRequest.RequestTypeID = New Guid(WebServiceHelperBase.requestTypeID_Void)
                ' Calls the overridable Process, so in SecureWebServiceProxyHelper this goes to
                ' its override, which accepts the void type.
                Dim strResponse As String = Process(voidRequest)

                If Not Package.TryDeserializeFromXml(strResponse, packageResponse) Then
                    Throw New PackageException("Unable to parse response string '" & strResponse & "'. ")
                End If

                ' CType throws InvalidCastException when the reply is another Package type. That
                ' error, like a parse failure, comes back as the PackageException below.
                response = New VoidResponse(CType(packageResponse, VoidResponse))

                Return response

            Catch ex As Exception
                Throw New PackageException("Unable to send void request. ", ex)
            End Try
        End Function


    End Class
End Namespace
