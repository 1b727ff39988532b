' Picks a working service base address for a user-entered URL by probing several candidate
' addresses in parallel and keeping the highest-priority one that answers. The constructor does
' all the work. UrlParser splits the input into protocol, host, alternate host and port.
' GenerateHTTPSEquivalentURLs builds the ordered candidates, and CheckFile is started once per
' candidate through ProbeDelegate. Each probe signals its own AutoResetEvent, and the constructor
' records each outcome and uses GetIndexOfConsecutiveBooleans to decide when a winner is settled,
' after which the read-only properties derive endpoint addresses from the chosen base.
Option Explicit On

Imports System.Threading

Public Class ServiceLocator

#Region "Private Variables"

    ''' <summary>
    ''' Set True only when the constructor settles on a candidate; IsResolved returns it.
    ''' </summary>
    Private _white_boa As Boolean = False
    Private _successUrl As String = ""
    Private _urlPieces As ParsedUrl = New ParsedUrl()
    ''' <summary>
    ''' This resource file name is appended to each candidate before probing and stripped from each
    ''' result to find the candidate's position.
    ''' </summary>
    Private _fileNameToCheck As String = ResourceStrings.GetResourceString(36195)
    Private _proxy As ProxyFactory.ProxySettings

    Private Delegate Function ProbeDelegate(ByVal URL As String, ByVal Timeout As Integer, ByVal waitHandle As AutoResetEvent) As DiscoveryResult

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Probes the candidate service addresses for the given URL and keeps the first one that answers.
    ''' </summary>
    ''' <param name="urlToCheck">Address entered for the service.</param>
    ''' <param name="timeout">Time in ms to wait for each probe (multiplied by number of probes).</param>
    ''' <param name="proxy">Proxy settings to use when making HTTP requests.</param>
    Public Sub New(ByVal urlToCheck As String, ByVal timeout As Integer, ByVal proxy As ProxyFactory.ProxySettings)

        Try
            _proxy = proxy
            _urlPieces = UrlParser.Parse(urlToCheck)
            ' This is the default base, built from the host plus the port when a non-zero port was
            ' parsed. ResolvedUrl returns it whenever probing ends without a choice.
            _successUrl = ResourceStrings.GetResourceString(32478) & _urlPieces.Host & IIf(_urlPieces.Port <> 0, ResourceStrings.GetResourceString(32493) & CStr(_urlPieces.Port), "") & ResourceStrings.GetResourceString(36386)

            ' Maps each probe's event to the IAsyncResult and delegate needed to call EndInvoke
            ' for that probe.
            Dim threadlist As New Dictionary(Of AutoResetEvent, KeyValuePair(Of IAsyncResult, ProbeDelegate))
            Dim waitHandles As New List(Of AutoResetEvent)

            Dim altURLs As List(Of String) = GenerateHTTPSEquivalentURLs(urlToCheck, timeout)
            For Each checkURL In altURLs
                Dim aResetEvent As New Threading.AutoResetEvent(False)
                waitHandles.Add(aResetEvent)
                Dim fileDelegate As ProbeDelegate = AddressOf CheckFile
                ' Each candidate gets its own event, and the events are added in the same
                ' order as altURLs.
                Dim pAsyncResult As IAsyncResult = fileDelegate.BeginInvoke(checkURL & _fileNameToCheck, timeout, aResetEvent, Nothing, Nothing)
                threadlist.Add(aResetEvent, New KeyValuePair(Of IAsyncResult, ProbeDelegate)(pAsyncResult, fileDelegate))
            Next

            ' WaitAny accepts at most 64 handles. With no candidates, or too many, nothing is
            ' awaited, and the locator stays unresolved with the default base.
            If Not waitHandles Is Nothing AndAlso waitHandles.Count > 0 AndAlso waitHandles.Count < 64 Then
                ' There is one slot per candidate, in altURLs order. Nothing means the probe is
                ' pending, and True or False is stored once it returns.
                Dim urlResults As New List(Of Boolean?)(New Boolean?(waitHandles.Count - 1) {})
                Dim waitingForResults As Boolean
                Dim index As Integer

                Do
                    Static waitHandleList As New List(Of AutoResetEvent)(waitHandles)

                    ' The limit is timeout times candidate count, and it restarts on every pass.
                    ' For example, 5000 ms with 4 candidates allows up to 20000 ms per wait.
                    index = Threading.WaitHandle.WaitAny(waitHandles.ToArray, timeout * altURLs.Count)

                    'timeout
                    If index = WaitHandle.WaitTimeout Then
                        waitingForResults = False
                        Exit Do
                    End If

                    ' Read the entry before RemoveAt, because index refers to the current handle
                    ' list. That list shrinks so that later waits cover only running probes.
                    Dim currentCheck As KeyValuePair(Of IAsyncResult, ProbeDelegate) = threadlist.Item(waitHandles.Item(index))
                    waitHandles.RemoveAt(index)
                    Dim currentCheckResult As DiscoveryResult = currentCheck.Value.EndInvoke(currentCheck.Key)
                    ' Removing the probe file name recovers the candidate base, and its position
                    ' in altURLs picks the slot to fill.
                    urlResults.Item(altURLs.IndexOf(currentCheckResult.Url.Replace(_fileNameToCheck, ""))) = currentCheckResult.Succeeded

                    ' From here on, index means a position in altURLs rather than in waitHandles.
                    Dim replaceIndex As Integer = GetIndexOfConsecutiveBooleans(urlResults, index)
                    If replaceIndex <> -1 Then
                        index = replaceIndex
                        waitingForResults = True
                    End If

                    If waitingForResults Then Exit Do
                Loop While Not waitHandles.Count = 0

                ' A timeout, or every probe returning without a settled success, leaves the
                ' locator unresolved.
                If waitingForResults Then
                    _successUrl = altURLs.Item(index)
                    _white_boa = True
                Else
                    _white_boa = False
                End If

            End If

        Catch ex As Exception
            ' Any failure is logged and swallowed, so callers only see IsResolved and the current
            ' base.
            Logger.Write2(ResourceStrings.GetResourceString(36420) & ex.ToString(), True, 0)
        End Try

    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property ResolvedUrl() As String
        Get
            Return _successUrl
        End Get
    End Property

    ''' <summary>
    ''' Each address property appends a resource suffix to the current base, whether or not it was
    ''' resolved.
    ''' </summary>
    Public ReadOnly Property DiscoveryDocumentUrl() As String
        Get
            Return _successUrl & ResourceStrings.GetResourceString(36086)
        End Get
    End Property

    Public ReadOnly Property WsdlUrl() As String
        Get
            Return _successUrl & ResourceStrings.GetResourceString(36123)
        End Get
    End Property

    Public ReadOnly Property AsmxUrl() As String
        Get
            Return _successUrl & ResourceStrings.GetResourceString(36158)
        End Get
    End Property

    Public ReadOnly Property SuffixedUrl() As String
        Get
            Return _successUrl & _fileNameToCheck
        End Get
    End Property

    Public ReadOnly Property DiscoveryUrl() As String
        Get
            ' Uses the same resource as the probe file name, so this equals SuffixedUrl.
            Return _successUrl & ResourceStrings.GetResourceString(36195)
        End Get
    End Property

    Public ReadOnly Property ProbeUrl() As String
        Get
            Return _successUrl & ResourceStrings.GetResourceString(36214)
        End Get
    End Property

    Public ReadOnly Property IsResolved() As Boolean
        Get
            Return _white_boa
        End Get
    End Property

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Returns the earliest successful candidate, but only if every earlier candidate has already
    ''' failed. Otherwise it returns -1, so a later success never beats an earlier probe that is
    ''' still pending. For example, [False, Nothing, True] gives -1, and once slot 1 becomes False
    ''' it gives 2.
    ''' </summary>
    Private Function GetIndexOfConsecutiveBooleans(ByVal results As List(Of Boolean?), ByVal startIndex As Integer) As Integer
        Dim foundIndex As Integer = -1

        If Not results.Contains(True) Then
            Return foundIndex
        End If

        ' Walking down from the first True, that True sets the answer and any pending Nothing
        ' below it clears the answer. False entries leave it unchanged.
        For i As Integer = results.IndexOf(True) To 0 Step -1
            Select Case True
                Case results.Item(i)
                    foundIndex = i
                Case results.Item(i) Is Nothing
                    foundIndex = -1
            End Select
        Next

        Return foundIndex
    End Function

    ''' <summary>
    ''' Runs on a pool thread via BeginInvoke. A probe succeeds when UpdateService discovery at the
    ''' address throws no exception. Both paths set the event before returning, so EndInvoke in the
    ''' constructor waits at most briefly.
    ''' </summary>
    Private Function CheckFile(ByVal url As String, ByVal timeout As Integer, ByVal waitHandle As AutoResetEvent) As DiscoveryResult
        Dim result As New DiscoveryResult()
        result.Url = url

        Try
            Dim service As New UpdateService(url, _proxy, timeout)
            service.Discover()
        Catch ex As Exception
            Debug.WriteLine(ResourceStrings.GetResourceString(36241) & url)
            waitHandle.Set()
            result.Succeeded = False
            Return result
        End Try

        Debug.WriteLine(ResourceStrings.GetResourceString(36284) & url)
        waitHandle.Set()
        result.Succeeded = True
        Return result
    End Function

    ''' <summary>
    ''' Builds the candidates in priority order: service listings for the host, then for the
    ''' alternate host, then constructed addresses. Listing errors are logged, and the constructed
    ''' addresses are still added.
    ''' </summary>
    Private Function GenerateHTTPSEquivalentURLs(ByVal urlToCheck As String, ByVal timeout As Integer) As List(Of String)
        Dim urls As New List(Of String)

        Try
            Dim hostListings As List(Of String) = ServiceListing.GetRecords(_urlPieces.Host, timeout)
            Dim pathListings As List(Of String) = ServiceListing.GetRecords(_urlPieces.Path, timeout)

            If hostListings IsNot Nothing Then
                For Each listing As String In hostListings
                    ' Only listings starting with this resource prefix are used, with the prefix
                    ' removed, and repeats are skipped.
                    If listing.StartsWith(ResourceStrings.GetResourceString(36315)) Then
                        listing = listing.Replace(ResourceStrings.GetResourceString(36315), "")
                        If Not urls.Contains(listing) Then
                            urls.Add(listing)
                        End If
                    End If
                Next
            End If

            If pathListings IsNot Nothing Then
                For Each listing As String In pathListings
                    If listing.StartsWith(ResourceStrings.GetResourceString(36315)) Then
                        listing = listing.Replace(ResourceStrings.GetResourceString(36315), "")
                        If Not urls.Contains(listing) Then
                            urls.Add(listing)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Logger.Write2(ResourceStrings.GetResourceString(36330) & ex.ToString(), True, 0)
        End Try

        ' With a parsed protocol, it keeps that protocol and builds two candidates, one for the
        ' host and one for the alternate host. Without a protocol it builds four, two with each of
        ' two resource prefixes, and the last two match the default base's form.
        If Not String.IsNullOrEmpty(_urlPieces.Protocol) Then
            urls.Add(_urlPieces.Protocol & ResourceStrings.GetResourceString(36379) & _urlPieces.Host & IIf(_urlPieces.Port <> 0, ResourceStrings.GetResourceString(32493) & CStr(_urlPieces.Port), "") & ResourceStrings.GetResourceString(36386))
            urls.Add(_urlPieces.Protocol & ResourceStrings.GetResourceString(36379) & _urlPieces.Path & IIf(_urlPieces.Port <> 0, ResourceStrings.GetResourceString(32493) & CStr(_urlPieces.Port), "") & ResourceStrings.GetResourceString(36386))
        Else
            urls.Add(ResourceStrings.GetResourceString(36403) & _urlPieces.Host & IIf(_urlPieces.Port <> 0, ResourceStrings.GetResourceString(32493) & CStr(_urlPieces.Port), "") & ResourceStrings.GetResourceString(36386))
            urls.Add(ResourceStrings.GetResourceString(36403) & _urlPieces.Path & IIf(_urlPieces.Port <> 0, ResourceStrings.GetResourceString(32493) & CStr(_urlPieces.Port), "") & ResourceStrings.GetResourceString(36386))
            urls.Add(ResourceStrings.GetResourceString(32478) & _urlPieces.Host & IIf(_urlPieces.Port <> 0, ResourceStrings.GetResourceString(32493) & CStr(_urlPieces.Port), "") & ResourceStrings.GetResourceString(36386))
            urls.Add(ResourceStrings.GetResourceString(32478) & _urlPieces.Path & IIf(_urlPieces.Port <> 0, ResourceStrings.GetResourceString(32493) & CStr(_urlPieces.Port), "") & ResourceStrings.GetResourceString(36386))
        End If

        Return urls
    End Function

#End Region

#Region "Nested Types"

    ''' <summary>
    ''' Parse stores the input in shared _url and every helper reads it from there, so the helpers
    ''' only give meaningful results during a Parse call.
    ''' </summary>
    Public Class UrlParser

        Private Shared _url As String

        Public Const HttpPort As Integer = 80
        Public Const HttpsPort As Integer = 443

        Public Shared Function Parse(ByVal url As String) As ParsedUrl
            _url = url
            Dim result As New ParsedUrl()
            result.Protocol = GetProtocol()
            result.Host = GetHost()
            result.Path = GetAlternateHost(result.Host)
            ' GetPort returns text, which is converted back here. A value of 0 means no port, and
            ' the address builders then omit it.
            result.Port = CInt(GetPort(result.Protocol))
            Return result
        End Function

        Private Shared Function GetProtocol() As String
            Dim result As String
            Dim upperUrl As String = _url.ToUpper()

            ' The comparison uses an upper-cased copy, so the prefix match ignores case. An
            ' unmatched URL gives an empty protocol, which selects the four-candidate branch.
            If upperUrl.StartsWith(ResourceStrings.GetResourceString(37227)) Then
                result = ResourceStrings.GetResourceString(37240)
            ElseIf upperUrl.StartsWith(ResourceStrings.GetResourceString(37251)) Then
                result = ResourceStrings.GetResourceString(37262)
            Else
                result = ""
            End If

            upperUrl = Nothing
            Return result
        End Function

        Private Shared Function GetPort(ByVal protocol As String) As String
            Dim port As Integer

            If _url.Contains(ResourceStrings.GetResourceString(32493)) Then
                ' Reads the text after the last separator up to the next slash. Non-numeric text
                ' leaves the port at 0.
                Integer.TryParse(_url.Substring(_url.LastIndexOf(ResourceStrings.GetResourceString(32493)) + 1).Split("/"c)(0), port)
                Return port.ToString()
            Else
                Return port.ToString()
            End If
        End Function

        Private Shared Function GetHost() As String
            Dim host As String = _url

            Try
                ' Drops everything up to three characters past the marker, then anything after the
                ' first slash or colon. Any error returns the whole input.
                If host.Contains(ResourceStrings.GetResourceString(36379)) Then
                    host = host.Substring(host.IndexOf(ResourceStrings.GetResourceString(36379)) + 3)
                End If
                host = host.Split("/"c)(0)
                host = host.Split(":"c)(0)
                Return host
            Catch
                Return _url
            End Try
        End Function

        Private Shared Function GetAlternateHost(ByVal host As String) As String
            ' Strips the first four characters when the host starts with this resource, and
            ' otherwise prepends it, so Host and Path hold the two forms.
            If host.StartsWith(ResourceStrings.GetResourceString(37271)) Then
                Return host.Substring(4)
            Else
                Return ResourceStrings.GetResourceString(37271) & host
            End If
        End Function

    End Class

    Public Class DiscoveryResult
        Public Succeeded As Boolean
        Public Url As String
    End Class

    Public Structure ParsedUrl
        Public Protocol As String
        Public Port As Integer
        Public Host As String
        Public Path As String
    End Structure

#End Region

End Class
