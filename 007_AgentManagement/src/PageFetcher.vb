' Downloads a URL through a proxy chosen by ProxyEnums and reduces the outcome to a small status
' record. FetchPage makes the request and reads the response text, and any exception replaces that
' text with the exception's full string and clears a success flag. Both values then go to
' GetStatus, which either reports success as code 0 or pulls a three-digit HTTP status out of the
' exception text and maps it to a name and a description. Callers receive only the FetchResult
' structure holding that code, message and description, not the page body.
Imports System.Net
Imports AgentManagement.PageFetcher
Imports System.IO

Public Class PageFetcher

    ''' <summary>
    ''' Fetches the URL with the proxy that ProxyEnums.GetWebProxy returns for this URL and these
    ''' settings. All failures are caught here rather than thrown to the caller, so a failed fetch
    ''' is visible only through the code and message of the returned FetchResult.
    ''' </summary>
    Public Shared Function FetchPage(ByVal url As String, ByVal proxySettings As ProxyEnums.ProxySettings) As FetchResult
        Dim strPayload As String = ""
        ' Starts as True and is cleared only in the Catch block, so any exception, from building
        ' the request through reading the stream, marks the fetch as failed.
        Dim blnSuccess As Boolean = True
        Try
            ' WebRequest.Create chooses the request type from the URL's scheme and throws for a
            ' malformed or unsupported URL; that exception lands in the Catch below and ends up as
            ' code -1 or an unknown code in GetStatus.
            Dim objWebRequest As WebRequest = WebRequest.Create(url)
            objWebRequest.Proxy = ProxyEnums.GetWebProxy(url, proxySettings)
            ' For HTTP requests GetResponse throws a WebException on error statuses such as 404 or
            ' 500, which is how those codes reach the Catch block and the status parsing. The
            ' Using blocks close the response and the reader even when reading fails partway.
            Using objResponse As WebResponse = objWebRequest.GetResponse
                Using objStreamReader As StreamReader = New StreamReader(objResponse.GetResponseStream)
                    Dim strNextLine As String = objStreamReader.ReadLine
                    ' Reading stops at the end of the stream or at the first empty line, so
                    ' anything after a blank line in the response is never read.
                    While strNextLine IsNot Nothing AndAlso strNextLine.Length > 0
                        ' Each line is appended with vbNewLine, so line endings are normalised and
                        ' the text always ends with a newline when any line was read.
                        strPayload &= strNextLine & vbNewLine
                        strNextLine = objStreamReader.ReadLine
                    End While
                End Using
            End Using
        Catch ex As Exception
            blnSuccess = False
            ' An error response can still be attached to the WebException; closing it releases the
            ' underlying connection, which the Using blocks never reach because GetResponse threw
            ' before assigning objResponse.
            If TypeOf ex Is WebException AndAlso DirectCast(ex, WebException).Response IsNot Nothing Then DirectCast(ex, WebException).Response.Close()
            ' The whole exception text, not just its message, is kept because GetStatus searches
            ' it for the "error: (" marker that precedes the status number.
            strPayload = ex.ToString
        End Try
        ' On success the payload is passed along but GetStatus does not use it, so the read text
        ' does not appear in the returned result.
        Return GetStatus(strPayload, blnSuccess)
    End Function

#Region "Status Codes"
    ''' <summary>
    ''' The success argument is declared as String, so the Boolean passed in becomes "True" or
    ''' "False" and is converted back to Boolean by the If test below.
    ''' </summary>
    Private Shared Function GetStatus(ByVal payload As String, ByVal success As String) As FetchResult
        ' As a structure it starts with Code 0 and Nothing for both strings, and any field left
        ' unset in a branch keeps those defaults.
        Dim objMetrics As FetchResult
        If success Then
            objMetrics.Code = 0
            objMetrics.Message = "Success"
            objMetrics.Description = ""
        Else
            Try
                ' Takes the three characters right after the marker and converts them to Short.
                ' For the text "The remote server returned an error: (404) Not Found.", IndexOf
                ' finds the marker, adding its length of 8 lands on "4", and Substring yields
                ' "404", so Code becomes 404. Text that is too short or characters that are not a
                ' number make Substring or the conversion throw, which falls to the Catch and
                ' yields code -1.
                objMetrics.Code = payload.Substring(payload.IndexOf("error: (") + "error: (".Length, 3)
                ' A parsed value of zero or less skips the table, leaving Message and Description
                ' as Nothing.
                If objMetrics.Code > 0 Then
                    ' Each recognised status sets a short name in Message and an explanatory
                    ' sentence in Description, and some codes such as 302, 407 and 507 leave
                    ' Description empty.
                    Select Case objMetrics.Code
                        Case 300
                            objMetrics.Message = "Multiple Choices"
                            objMetrics.Description = "Indicates multiple options for the resource that the client may follow. It, for instance, could be used to present different format options for video, list files with different extensions, or word sense disambiguation."
                        Case 301
                            objMetrics.Message = "Moved Permanently"
                            objMetrics.Description = "This and all future requests should be directed to the given URI."
                        Case 302
                            objMetrics.Message = "Found"
                            objMetrics.Description = ""
                        Case 304
                            objMetrics.Message = "Not Modified"
                            objMetrics.Description = "Indicates the resource has not been modified since last requested. Typically, the HTTP client provides a header like the If-Modified-Since header to provide a time against which to compare. Utilizing this saves bandwidth and reprocessing on both the server and client, as only the header data must be sent and received in comparison to the entirety of the page being re-processed by the server, then resent using more bandwidth of the server and client."
                        Case 306
                            objMetrics.Message = "Switch Proxy"
                            objMetrics.Description = "No longer used."
                        Case 400
                            objMetrics.Message = "Bad Request"
                            objMetrics.Description = "The request contains bad syntax or cannot be fulfilled"
                        Case 401
                            objMetrics.Message = "Unauthorized"
                            objMetrics.Description = "Similar to 403 Forbidden, but specifically for use when authentication is possible but has failed or not yet been provided. The response must include a WWW-Authenticate header field containing a challenge applicable to the requested resource."
                        Case 403
                            objMetrics.Message = "Forbidden"
                            objMetrics.Description = "The request was a legal request, but the server is refusing to respond to it. Unlike a 401 Unauthorized response, authenticating will make no difference."
                        Case 404
                            objMetrics.Message = "Not Found"
                            objMetrics.Description = "The requested resource could not be found but may be available again in the future. Subsequent requests by the client are permissible."
                        Case 405
                            objMetrics.Message = "Method Not Allowed"
                            objMetrics.Description = "A request was made of a resource using a request method not supported by that resource; for example, using GET on a form which requires data to be presented via POST, or using PUT on a read-only resource."
                        Case 406
                            objMetrics.Message = "Not Acceptable"
                            objMetrics.Description = "The requested resource is only capable of generating content not acceptable according to the Accept headers sent in the request."
                        Case 407
                            objMetrics.Message = "Proxy Authentication Required"
                            objMetrics.Description = ""
                        Case 408
                            objMetrics.Message = "Request Timeout"
                            objMetrics.Description = "The server timed out waiting for the request."
                        Case 409
                            objMetrics.Message = "Conflict"
                            objMetrics.Description = "Indicates that the request could not be processed because of conflict in the request, such as an edit conflict."
                        Case 410
                            objMetrics.Message = "Gone"
                            objMetrics.Description = "Indicates that the resource requested is no longer available and will not be available again. This should be used when a resource has been intentionally removed; however, it is not necessary to return this code and a 404 Not Found can be issued instead. Upon receiving a 410 status code, the client should not request the resource again in the future. Clients such as search engines should remove the resource from their indexes."
                        Case 411
                            objMetrics.Message = "Length Required"
                            objMetrics.Description = "The request did not specify the length of its content, which is required by the requested resource."
                        Case 412
                            objMetrics.Message = "Precondition Failed"
                            objMetrics.Description = "The server does not meet one of the preconditions that the requester put on the request."
                        Case 413
                            objMetrics.Message = "Request Entity Too Large"
                            objMetrics.Description = "The request is larger than the server is willing or able to process."
                        Case 414
                            objMetrics.Message = "Request-URI Too Long"
                            objMetrics.Description = "The URI provided was too long for the server to process."
                        Case 415
                            objMetrics.Message = "Unsupported Media Type"
                            objMetrics.Description = "The request did not specify any media types that the server or resource supports. For example the client specified that an image resource should be served as image/svg+xml, but the server cannot find a matching version of the image."
                        Case 416
                            objMetrics.Message = "Requested Range Not Satisfiable"
                            objMetrics.Description = "The client has asked for a portion of the file, but the server cannot supply that portion (for example, if the client asked for a part of the file that lies beyond the end of the file)."
                        Case 417
                            objMetrics.Message = "Expectation Failed"
                            objMetrics.Description = "The server cannot meet the requirements of the Expect request-header field."
                        Case 418
                            objMetrics.Message = "I'm a teapot"
                            objMetrics.Description = "The HTCPCP server is a teapot. The responding entity MAY be short and stout. Defined by the April Fools' specification RFC 2324. See Hyper Text Coffee Pot Control Protocol for more information."
                        Case 422
                            objMetrics.Message = "Unprocessable Entity"
                            objMetrics.Description = "The request was well-formed but was unable to be followed due to semantic errors."
                        Case 423
                            objMetrics.Message = "Locked"
                            objMetrics.Description = "The resource that is being accessed is locked"
                        Case 424
                            objMetrics.Message = "Failed Dependency"
                            objMetrics.Description = "The request failed due to failure of a previous request (e.g. a PROPPATCH)."
                        Case 425
                            objMetrics.Message = "Unordered Collection"
                            objMetrics.Description = ""
                        Case 426
                            objMetrics.Message = "Upgrade Required"
                            objMetrics.Description = "The client should switch to TLS/1.0."
                        Case 449
                            objMetrics.Message = "Retry With"
                            objMetrics.Description = "A Microsoft extension. The request should be retried after doing the appropriate action."
                        Case 500
                            objMetrics.Message = "Internal Server Error"
                            objMetrics.Description = "A generic error message, given when no more specific message is suitable."
                        Case 501
                            objMetrics.Message = "Not Implemented"
                            objMetrics.Description = "The server either does not recognise the request method, or it lacks the ability to fulfil the request."
                        Case 502
                            objMetrics.Message = "Bad Gateway"
                            objMetrics.Description = "The server was acting as a gateway or proxy and received an invalid response from the upstream server."
                        Case 503
                            objMetrics.Message = "Service Unavailable"
                            objMetrics.Description = "The server is currently unavailable (because it is overloaded or down for maintenance). Generally, this is a temporary stat"
                        Case 504
                            objMetrics.Message = "Gateway Timeout"
                            objMetrics.Description = "The server was acting as a gateway or proxy and did not receive a timely request from the upstream server."
                        Case 505
                            objMetrics.Message = "HTTP Version Not Supported"
                            objMetrics.Description = "The server does not support the HTTP protocol version used in the request."
                        Case 506
                            objMetrics.Message = "Variant Also Negotiates "
                            objMetrics.Description = "Transparent content negotiation for the request, results in a circular reference."
                        Case 507
                            objMetrics.Message = "Insufficient Storage"
                            objMetrics.Description = ""
                        Case 509
                            objMetrics.Message = "Bandwidth Limit Exceeded"
                            objMetrics.Description = "This status code, while used by many servers, is not specified in any RFCs."
                        Case 510
                            objMetrics.Message = "Not Extended"
                            objMetrics.Description = "Further extensions to the request are required for the server to fulfil it."
                        ' Any positive number not listed, for example 429 or 508, keeps its parsed
                        ' code but gets the generic "Unknown Error" message.
                        Case Else
                            objMetrics.Message = "Unknown Error"
                            objMetrics.Description = ""
                    End Select
                End If
            Catch
                ' Code -1 marks a failure whose text held no readable status number, such as a DNS
                ' or connection failure that produced no HTTP response, and it cannot collide with
                ' the success code 0 or any real status.
                objMetrics.Code = -1
                objMetrics.Message = "Failed"
                objMetrics.Description = ""
            End Try
        End If
        Return objMetrics
    End Function
#End Region


    ''' <summary>
    ''' Status record returned by FetchPage: Code is 0 on success, -1 when no status could be
    ''' parsed, or the three-digit number taken from the error text.
    ''' </summary>
    Public Structure FetchResult
        Dim Message As String
        ''' <summary>
        ''' Short is wide enough for any three-digit value that the parsing above can produce.
        ''' </summary>
        Dim Code As Short
        Dim Description As String
    End Structure
End Class
