' Runs remote framework detection and local host checks on delegates bounded by a timeout, and
' stores what they return on an AgentInfo record. It also holds helpers for that work: regex
' screening of text, building per-entity maps of scan labels to endpoints, reverse lookup of a
' label from a printer protocol address, joining value lists, and ranking model strings into a
' device type. The two invoke methods read the shared _cancelled flag before they start and again
' after the wait, so a cancelled scan leaves info untouched. Every string key, pattern and
' separator comes from StringTable at call time.
Imports System.Net.Sockets
Imports DalmeBex.DCA.ScanEngine.Common
Imports System.Threading
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission
Imports DalmeBex.Common
Imports System.Text.RegularExpressions
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.SNMP

Partial Public Class AgentScanner
    Implements IDisposable

#Region "DATALOADER_MANAGER"

Partial Private Class PatternMatcher
    ''' <summary>
    ''' Walks every successive match into a list and reports whether at least one was found. An
    ''' exception during the walk is swallowed, and any matches collected before it still count
    ''' toward a True result.
    ''' </summary>
    Private Shared Function HasMatch(ByVal pattern As Regex, ByVal str As String, Optional ByVal ignoreEmptyStringOverride As Boolean = True) As Boolean
        Dim result As Match = pattern.Match(str)
        Dim matchList As New List(Of String)

        Try
            While result.Success

                matchList.Add(result.Groups(0).Captures(0).ToString)
                result = result.NextMatch()

            End While
        Catch ex As Exception

        End Try

        Return (matchList IsNot Nothing AndAlso matchList.Count > 0)

    End Function

    ''' <summary>
    ''' Tries each regex in list order and stops at the first that matches. A Nothing or empty list
    ''' yields False.
    ''' </summary>
    Private Shared Function HasMatch(ByVal regexList As List(Of Regex), ByVal str As String, Optional ByVal ignoreEmptyStringOverride As Boolean = True) As Boolean

        If regexList IsNot Nothing AndAlso regexList.Count > 0 Then
            For Each currentRegex In regexList
                If HasMatch(currentRegex, str) Then
                    Return True
                End If
            Next
        End If
        Return False

    End Function


    ''' <summary>
    ''' The six patterns are rebuilt on every call. The first five ignore case and the last is
    ''' case-sensitive. The result is True only when the input matches none of them, so text hit by
    ''' any pattern returns False.
    ''' </summary>
    Public Shared Function IsExcludedText(ByVal input As String) As Boolean

        Dim IgnoreRegExList As New List(Of Regex)
        With IgnoreRegExList
            .Add(New Regex(StringTable.GetString(12923), RegexOptions.IgnoreCase))
            .Add(New Regex(StringTable.GetString(13006), RegexOptions.IgnoreCase))
            .Add(New Regex(StringTable.GetString(13091), RegexOptions.IgnoreCase))
            .Add(New Regex(StringTable.GetString(13156), RegexOptions.IgnoreCase))
            .Add(New Regex(StringTable.GetString(13223), RegexOptions.IgnoreCase))
            .Add(New Regex(StringTable.GetString(13318), RegexOptions.None))
        End With
        Return Not (HasMatch(IgnoreRegExList, input))
    End Function
End Class

    ''' <summary>
    ''' Writes info.Result only when detection finishes within the timeout and no cancellation has
    ''' been seen. Otherwise info is left as it was.
    ''' </summary>
    Public Sub InvokeScanWithTimeout(ByRef info As AgentInfo, ByVal hostName As String, ByVal userName As String, ByVal password As String, ByVal domain As String, ByVal timeout As Integer)

        Try
            Dim frameworkSource As New NetFrameworkDetector
            Dim provider As New FrameworkInfoProvider(AddressOf frameworkSource.DetectRemoteFramework)
            ' Cancellation is checked before any background work starts, so a cancelled scan never
            ' calls the detector.
            If _cancelled Then Exit Sub

            ' The timeout is passed to the callee and also bounds the wait. On timeout EndInvoke
            ' runs only once the call ends, so the call keeps running in the background and
            ' info.Result keeps its previous value. Errors, including ones rethrown by EndInvoke,
            ' are swallowed.
            Dim asyncResult As IAsyncResult = provider.BeginInvoke(hostName, userName, password, domain, timeout, Nothing, Nothing)
            If asyncResult.AsyncWaitHandle.WaitOne(timeout, False) Then
                Dim frameworkResult As NetFrameworkDetector.DetectionResult = provider.EndInvoke(asyncResult)
                ' Cancellation is checked again after the wait, because _cancelled may have been
                ' set while detection ran.
                If _cancelled Then Exit Sub

                info.Result = frameworkResult
            Else
                EndWhenDone(asyncResult, AddressOf provider.EndInvoke)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks the host named by info.RequestText with the supplied credentials and stores the
    ''' result in info.Device.
    ''' </summary>
    Public Sub InvokeLocalWithTimeout(ByRef info As AgentInfo, ByVal timeout As Integer, ByVal accountInfo As RequestOptions.Credentials)
        Try
            Dim scanDelegate As New LocalScanDelegate(AddressOf HostChecker.CheckHost)
            If _cancelled Then Exit Sub

            ' If accountInfo is Nothing, reading its members throws here, and the Catch below
            ' clears info.Device.
            Dim asyncResult As IAsyncResult = scanDelegate.BeginInvoke(info.RequestText, timeout, accountInfo.UserName, accountInfo.Password, accountInfo.Domain, Nothing, Nothing)
            If asyncResult.AsyncWaitHandle.WaitOne(timeout, False) Then
                If _cancelled Then
                    ' The call already finished, so it is ended without its result being used, and
                    ' info.Device keeps whatever it held before.
                    EndQuietly(asyncResult, AddressOf scanDelegate.EndInvoke)
                    Exit Sub
                End If

                info.Device = scanDelegate.EndInvoke(asyncResult)
            Else
                ' On timeout, a Device left over from an earlier check is kept but its Details are
                ' cleared, so stale details are not reported for this host.
                EndWhenDone(asyncResult, AddressOf scanDelegate.EndInvoke)
                If info.Device IsNot Nothing Then
                    info.Device.Details = Nothing
                End If
            End If
        Catch ex As Exception
            ' Any failure, including one rethrown by EndInvoke, leaves no device on the record.
            info.Device = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' string = entity description string
    ''' List of key value pairs = 
    '''     KEY= JalrovikScanLabels enum value 
    '''     VALUE= Jalrovik Scan settings label. 
    '''</summary>
    Private Function BuildLabelMap(ByVal entityName As String) As Dictionary(Of JalrovikScanLabels, List(Of DeviceProtocolEntry))
        ' An entity missing from _labelLookup gets an empty map. A known entity always gets an
        ' INITIALIZER entry whose address is that enum member's name.
        Dim scanLabelList As New Dictionary(Of JalrovikScanLabels, List(Of DeviceProtocolEntry))
        Dim labelValue As String
        Dim jalrovikScanLabel As JalrovikScanLabels
        If _labelLookup.ContainsEntry(entityName) Then

            scanLabelList.Add(JalrovikScanLabels.INITIALIZER, CreateEndpointList(JalrovikScanLabels.INITIALIZER.ToString))

            ' Each remaining label is cast by its numeric value to a DeviceRegistry.PropertyCode
            ' to read the entity's setting, so the two enums must share underlying values.
            For Each element In [Enum].GetValues(GetType(JalrovikScanLabels))
                Try
                    jalrovikScanLabel = CType(element, JalrovikScanLabels)
                Catch ex As Exception
                    jalrovikScanLabel = Nothing
                End Try

                ' In VB, Nothing for an enum compares as zero, so the member with value zero is
                ' skipped as well as INITIALIZER.
                If jalrovikScanLabel <> JalrovikScanLabels.INITIALIZER AndAlso jalrovikScanLabel <> Nothing Then
                    labelValue = _labelLookup.Item(entityName).GetValue(CType(jalrovikScanLabel, DeviceRegistry.PropertyCode))
                    ' Labels with a Nothing or empty setting are left out of the map, so callers
                    ' must not assume every label is present.
                    If Not String.IsNullOrEmpty(labelValue) Then scanLabelList.Add(CType(element, JalrovikScanLabels), CreateEndpointList(labelValue))
                End If
            Next
        End If
        Return scanLabelList
    End Function

    ''' <summary>
    ''' Wraps one address in a single-entry list tagged with the Jalrovik protocol, which is the
    ''' shape the label map expects.
    ''' </summary>
    Private Shared Function CreateEndpointList(ByVal address As String) As List(Of DeviceProtocolEntry)
        Dim entries As New List(Of DeviceProtocolEntry)
        entries.Add(New DeviceProtocolEntry(LocalCommunicationProtocol.Jalrovik, address))

        Return entries
    End Function

    ''' <summary>
    ''' Returns a new list of three filter strings on each call, so callers may change it freely.
    ''' </summary>
    Private Function GetDefaultFilters() As List(Of String)
        Dim filters As New List(Of String)

        With filters
            .Add(StringTable.GetString(3233))
            .Add(StringTable.GetString(5331))
            .Add(StringTable.GetString(5405))
        End With

        Return filters
    End Function

    ''' <summary>
    ''' Search the dictionary using the folderName entry and search for the given filePath. If there is a match return the key. 
    ''' </summary>
    Friend Function FindLabelForValue(ByVal value As String) As String
        ' Blank or Nothing input returns an empty string without building the protocol map.
        If CollectionExtensions.IsNullOrBlank(value) Then Return String.Empty


        value = value.Trim()
        ' The map is rebuilt on every call, and the first label in its enumeration order that
        ' matches wins.
        Dim protocolMap As Dictionary(Of String, List(Of DeviceProtocolEntry)) = PrinterProtocolCatalog.BuildProtocolMap()

        'Loop through Keys(Scan Folders)
        For Each label In protocolMap.Keys
            If CollectionExtensions.IsNullOrBlank(label) Then Continue For

            'Loop through connection strings.
            For Each entry In protocolMap.Item(label)
                If CollectionExtensions.IsNullOrBlank(entry.Address) Then Continue For

                'Check path value on key 'label'
                If entry.Address.Contains(value) Then
                    Return label
                End If
            Next
        Next

        ' A miss is logged with the trimmed value before the empty string is returned.
        _logger.Log(StringTable.GetString(455) & value & StringTable.GetString(486))
        Return String.Empty
    End Function

    ''' <summary>
    ''' With joinAll False it returns the first non-empty value that is allowed. Otherwise it joins
    ''' all such values with the separator. When includeFlagged is False, values containing the
    ''' marker string are dropped. VB string comparison treats Nothing as equal to String.Empty, so
    ''' Nothing entries are skipped too.
    ''' </summary>
    Private Function JoinValues(ByVal values As List(Of String), ByVal joinAll As Boolean, Optional ByVal includeFlagged As Boolean = True) As String
        Dim joined As String = ""
        For Each value In values
            If value <> String.Empty Then
                If includeFlagged = False AndAlso value.Contains(StringTable.GetString(11768)) = True Then
                    Continue For
                End If

                If joinAll = False Then
                    Return value
                Else
                    joined &= value & StringTable.GetString(9981)
                End If
            End If
        Next

        ' Only trailing commas are trimmed, including any a value itself ended with. An input with
        ' no usable value gives "".
        Return joined.TrimEnd(","c)
    End Function

    ''' <summary>
    ''' Works like JoinValues, except that it drops values exactly equal to either of two table
    ''' strings and has no marker test.
    ''' </summary>
    Private Function JoinFilteredValues(ByVal values As List(Of String), ByVal joinAll As Boolean) As String
        Dim joined As String = ""
        For Each value In values

            If value <> String.Empty AndAlso value <> StringTable.GetString(9163) AndAlso value <> StringTable.GetString(11771) Then
                If joinAll = False Then
                    Return value
                Else
                    joined &= value & StringTable.GetString(9981)
                End If
            End If
        Next

        Return joined.TrimEnd(","c)
    End Function

    ''' <summary>
    ''' Returns "" for Nothing or empty input. Otherwise it compares the upper-cased model against
    ''' an ordered chain of tests.
    ''' </summary>
    Public Shared Function ClassifyDeviceModel(ByVal model As String) As String
        Dim deviceType As String = ""
        If String.IsNullOrEmpty(model) Then Return ""
        model = model.ToUpper()

        If Not String.IsNullOrEmpty(model) Then
            ' The first test that matches decides the type, so a model matching several keys gets
            ' the earliest one. The type returned can differ from the key that matched, as in the
            ' second branch.
            If model.StartsWith(StringTable.GetString(10599)) OrElse model.Contains(StringTable.GetString(11776)) Then
                deviceType = StringTable.GetString(10599)
            ElseIf model.Contains(StringTable.GetString(11807)) OrElse model.Contains(StringTable.GetString(10641)) Then
                deviceType = StringTable.GetString(10654)
            ElseIf model.Contains(StringTable.GetString(11822)) OrElse model.Contains(StringTable.GetString(11833)) Then
                deviceType = StringTable.GetString(11822)
            ElseIf model.Contains(StringTable.GetString(11846)) Then
                deviceType = StringTable.GetString(11846)
            ElseIf model.Contains(StringTable.GetString(10626)) OrElse model.StartsWith(StringTable.GetString(11857)) OrElse model.StartsWith(StringTable.GetString(11864)) Then
                deviceType = StringTable.GetString(10626)
            ElseIf model.Contains(StringTable.GetString(11871)) Then
                deviceType = StringTable.GetString(11871)
            ElseIf model.StartsWith(StringTable.GetString(10619)) OrElse model.Contains(StringTable.GetString(11886)) Then
                deviceType = StringTable.GetString(10619)
            ElseIf model.Contains(StringTable.GetString(11901)) Then
                deviceType = StringTable.GetString(11901)
            ElseIf model.StartsWith(StringTable.GetString(11912)) Then
                deviceType = StringTable.GetString(11912)
            ElseIf model.StartsWith(StringTable.GetString(11919)) Then
                deviceType = StringTable.GetString(11919)
            ElseIf model.Contains(StringTable.GetString(11932)) Then
                deviceType = StringTable.GetString(11932)
            ElseIf model.Contains(StringTable.GetString(11951)) Then
                deviceType = StringTable.GetString(11951)
            ElseIf model.Contains(StringTable.GetString(11962)) Then
                deviceType = StringTable.GetString(11962)
            ElseIf model.Contains(StringTable.GetString(10604)) Then
                deviceType = StringTable.GetString(10604)
            ElseIf model.Contains(StringTable.GetString(11973)) Then
                deviceType = StringTable.GetString(11973)
            ElseIf model.Contains(StringTable.GetString(10712)) Then
                deviceType = StringTable.GetString(10712)
            Else
                ' Models that match no test get a fixed fallback type, not an empty string.
                deviceType = StringTable.GetString(10089)
            End If
        End If

        Return deviceType

    End Function

    ''' <summary>
    ''' Removes only the first occurrence of search and trims the result. For example, text "ABC-X"
    ''' with search "-X" gives an InStr position of 4, so Remove(3, 2) leaves "ABC". When search is
    ''' not found, text is returned unchanged and untrimmed.
    ''' </summary>
    Private Function RemoveAfterSubstring(ByVal text As String, ByVal search As String) As String
        Dim position As Short = CShort(InStr(text, search))
        If position > 0 Then
            text = text.Remove(position - 1, search.Length).Trim()
        End If
        Return text
    End Function

#End Region

    ''' <summary>
    ''' Per-agent record filled in by the scan steps. InvokeLocalWithTimeout reads RequestText as
    ''' the host name and sets Device, and InvokeScanWithTimeout sets Result.
    ''' </summary>
    Public Class AgentInfo
        Public Commands As AgentCommands
        Public Payload As List(Of Byte)
        Public Label As String
        Public Device As HostChecker.CheckResult
        Public Result As NetFrameworkDetector.DetectionResult
        Public Hostname2 As String
        Public RequestText As String
        Public Status As Support.RingBuffer.ScanStatus
        Public Records As List(Of Dictionary(Of String, String))
        Public Locate2 As AgentLocate
        Public HostInfo As AgentHostInfo
        Public Responses As DataResponses
        Public Requests As DataRequests
        Public Configuration As AgentConfiguration
        Public LogInformation As AgentLogInformation
    End Class

End Class
