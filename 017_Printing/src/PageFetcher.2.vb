Imports System.Net
Imports System.IO

Partial Public Class PageFetcher

    Public Sub ResolveCachedPage(ByVal sIpAddress As String, ByRef sResult As String)

        ' Cleared at the start of each resolve so a status from an earlier call is not carried
        ' over.
        LastStatus = ""

        ' The URL ends with the seconds elapsed since a fixed date times 1000, so each request URL
        ' differs; after 90 seconds the suffix would be "90000".
        Dim sUrl As String = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111168) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)

        'Get the document
        Dim sPage As String = FetchPage(sIpAddress, sUrl)

        ' Candidates are tried in this order, and a later one runs only while every earlier one
        ' gave back a blank or whitespace-only page, so reordering changes which page wins.
        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111203) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(110714), sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111248) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress, sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111305) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(110714), sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111372) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(110902), sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111419) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(110902), sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111488) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(111043), sUrl)
        End If

        ' If none of the six addresses answered, sResult is cleared rather than left with its
        ' incoming value.
        If Trim(sPage) <> "" Then
            'Parse values from the page
            ExtractEmbeddedData(sPage, sResult)

            ' When ExtractEmbeddedData leaves sResult blank, the page's text is returned instead.
            If sResult.Trim() = "" Then
                sResult = ExtractPageText(sPage)
                Exit Sub
            End If
        Else
            sResult = ""
        End If

    End Sub

    ''' <summary>
    ''' Same address chain and order as ResolveCachedPage, but parsed with ExtractSection and then
    ''' ExtractMatchedValue.
    ''' </summary>
    Public Sub ResolveCachedPageFallback(ByVal sIpAddress As String, ByRef sResult As String)

        LastStatus = ""

        Dim sUrl As String = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111168) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)

        'Get the document
        Dim sPage As String = FetchPage(sIpAddress, sUrl)

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111203) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(110714), sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111248) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress, sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111305) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(110714), sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111372) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(110902), sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111419) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(110902), sUrl)
        End If

        If Trim(sPage) = "" Then
            sUrl = StringTable.GetString(8596) & sIpAddress & StringTable.GetString(111488) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000)
            sPage = FetchPage(sIpAddress & StringTable.GetString(111043), sUrl)
        End If

        If Trim(sPage) <> "" Then
            'Parse values from the page
            ExtractSection(sPage, sResult)

            ' When ExtractSection leaves sResult blank, ExtractMatchedValue is tried on the same
            ' page.
            If sResult.Trim() = "" Then
                ExtractMatchedValue(sPage, sResult)
                Exit Sub
            End If
        Else
            sResult = ""
        End If

    End Sub

    ''' <summary>
    ''' Returns the body of sUrl, or an empty string on any failure; errors raised while closing are
    ''' swallowed as well.
    ''' </summary>
    Public Function DownloadText(ByVal sUrl As String) As String

        'Local variable(s)
        Dim sRetStr As String = ""
        Dim hwrRequest As HttpWebRequest = Nothing
        Dim hwrResponse As HttpWebResponse = Nothing

        Try
            sRetStr = ""
            hwrRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
            hwrRequest.AllowAutoRedirect = True
            hwrRequest.KeepAlive = False
            ' HttpWebRequest.Timeout is in milliseconds, and a negative value other than -1 throws
            ' here, which ends up as an empty result.
            hwrRequest.Timeout = _timeout
            hwrResponse = CType(hwrRequest.GetResponse(), HttpWebResponse)

            'Get the data stream that is associated with the specified url. 
            Dim stMemStream As Stream = hwrRequest.GetResponse().GetResponseStream
            Dim srStreamReader As New StreamReader(stMemStream)
            sRetStr = srStreamReader.ReadToEnd()

            'Try to close these alone
            Try
                srStreamReader.Close()
            Catch
            End Try

        Catch exError As Exception
            ' Any failure collapses to an empty string, which the resolve methods read as "try the
            ' next address".
            sRetStr = ""
        Finally
            'Close the request now
            Try
                If Not IsNothing(sUrl) Then
                    Select Case True
                        Case True
                            hwrRequest.Abort()
                    End Select
                End If
            Catch
            End Try
            Try
                If Not IsNothing(hwrResponse) Then hwrResponse.Close()
            Catch
            End Try
        End Try

        'Return the results
        Return sRetStr

    End Function

    ''' <summary>
    ''' Like DownloadText, but sends browser-style headers and lets the caller choose connection
    ''' reuse; returns an empty string on any failure.
    ''' </summary>
    Public Function DownloadTextWithHeaders(ByVal sUrl As String, _
                                        Optional ByVal bKeepAlive As Boolean = True) As String

        'Local variable(s)
        Dim hwrRequest As HttpWebRequest
        Dim hwrResponse As HttpWebResponse = Nothing
        Dim wbcHeaders As New WebHeaderCollection
        Dim srStreamReader As StreamReader = Nothing
        Dim sRetStr As String

        Try
            sRetStr = ""

            'Add "http://" if we can't find it in the string
            If Mid(sUrl, 1, Len("http://")) <> "http://" Then
                Select Case True
                    Case True
                        sUrl = "http://" & sUrl
                End Select
            End If

            hwrRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
            hwrRequest.AllowAutoRedirect = True
            ' The same _timeout value is sent as the Keep-Alive header and used as the request
            ' timeout.
            wbcHeaders.Add("Keep-Alive", _timeout.ToString)
            ' Assigning Headers replaces the whole collection, so UserAgent and Accept must be set
            ' after this line or they would be lost.
            hwrRequest.Headers = wbcHeaders
            hwrRequest.UserAgent = App.FileDownloader.GetUserAgent()
            hwrRequest.Accept = "text/html, application/xml;q=0.9, application/xhtml+xml, image/png, image/webp, image/jpeg, image/gif, image/x-xbitmap, */*;q=0.1"
            hwrRequest.KeepAlive = bKeepAlive
            hwrRequest.Timeout = _timeout
            hwrResponse = CType(hwrRequest.GetResponse(), HttpWebResponse)

            'Get the data stream that is associated with the specified url. 
            Dim stMemStream As Stream = hwrRequest.GetResponse().GetResponseStream
            srStreamReader = New StreamReader(stMemStream)
            sRetStr = srStreamReader.ReadToEnd()

            'Try to close these alone
            Try
                srStreamReader.Close()
            Catch
            End Try

        Catch exError As Exception
            sRetStr = ""
        Finally
            'Close the request now
            Try
                ' The reader is closed here as well so it is released when an exception skips the
                ' close inside the Try.
                If Not IsNothing(srStreamReader) Then srStreamReader.Close()
            Catch
            End Try
            Try
                If Not IsNothing(hwrRequest) Then
                    hwrRequest.Abort()
                End If
            Catch
            End Try
            Try
                If Not IsNothing(hwrResponse) Then hwrResponse.Close()
            Catch
            End Try
        End Try

        'Return the results
        Return sRetStr

    End Function

End Class
