' Builds one device's report as a single string of text fragments, from values read through the
' Parser at a given address, community and port. RenderReport first normalizes the reported device
' type through an ordered chain of rules on the model, the system description and the channel's
' enabled options, where each rule sees the rewrites made by the rules before it. It then
' dispatches on the final type to a type-specific builder or helper object. Shared sections come
' before and after that branch. Read methods are recorded in Statuses as values are produced, and
' any exception logs the error and empties the result.
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.Common
Partial Public Class ReportBuilder2
    Implements IDisposable
    ''' <summary>
    ''' Connection type, device type and model are dereferenced without null checks, so a Nothing in
    ''' any of them raises an exception that the Catch turns into an empty result; only the system
    ''' description may be Nothing. The port is passed through unchanged to every reader.
    ''' </summary>
    Public Function RenderReport(ByVal candidateAddress As String, ByVal candidateDeviceType As String, ByVal candidateCommunity As String, _
           ByVal candidatePort As Integer, ByVal candidateModel As String, ByVal candidateSysDescr As String, _
           ByVal candidateConnectionType As String) As String


        ' The report is built by appending fragments to this string in a fixed order, so the order
        ' of the statements below is the order of sections in the output.
        Dim xResultXML As String = ""
        Dim lIsNetworkPrinter As Boolean = False
        Dim lIsDedicatedNetworkPrinter As Boolean = False
        Dim lIsClusterContainer As Boolean = False
        Try
            ' Trimmed and upper-cased before the comparison, so case and surrounding spaces in the
            ' connection type do not matter.
            If candidateConnectionType.ToUpper.Trim = StringTable.GetString(12861) Then
                lIsNetworkPrinter = True
            Else
                lIsNetworkPrinter = False
            End If
            If candidateDeviceType.Trim.ToUpper = StringTable.GetString(68587) Then
                If candidateModel.Trim.ToUpper.StartsWith(StringTable.GetString(73101)) Then candidateDeviceType = StringTable.GetString(73101)
            End If
            If candidateDeviceType.Trim.ToUpper = StringTable.GetString(68545) Then
                If candidateModel.Trim.ToUpper.StartsWith(StringTable.GetString(69995)) Then candidateDeviceType = StringTable.GetString(73110)
            End If
            If candidateDeviceType.Trim.ToUpper = StringTable.GetString(68545) Then
                If candidateModel.Trim.ToUpper.StartsWith(StringTable.GetString(69995)) Then candidateDeviceType = StringTable.GetString(73110)
            End If
            If candidateDeviceType = StringTable.GetString(68199) And _
    (candidateModel.ToUpper.IndexOf(StringTable.GetString(72650)) >= 0 Or candidateDeviceType.ToUpper.IndexOf(StringTable.GetString(72650)) >= 0) Then
                candidateDeviceType = StringTable.GetString(72650)
            End If
            If candidateDeviceType = StringTable.GetString(70140) And _
            ExceptionLists.ToshibaExceptions.Contains(candidateModel.Trim) Then
                candidateDeviceType = StringTable.GetString(70155)
                'Exception Toshiba
            End If
            If candidateDeviceType = StringTable.GetString(70861) And _
             ExceptionLists.RicohExceptions.Contains(candidateModel.Trim) Then
                candidateDeviceType = StringTable.GetString(70155)
            End If
            ' When this channel option is enabled, every model is affected. A model matched by
            ' RetryTextMatcher keeps its type but is flagged as a cluster container. Any other
            ' model is forced to type 68082, whatever earlier rules chose.
            If Channel.EnabledOptions.Contains(StringTable.GetString(73123)) Then
                If RetryTextMatcher.IsMatch(candidateModel) Then
                    lIsClusterContainer = True
                Else
                    candidateDeviceType = StringTable.GetString(68082)
                End If
            End If
            If candidateModel.Trim.ToUpper.StartsWith(StringTable.GetString(76235)) OrElse candidateModel.Trim.ToUpper.StartsWith(StringTable.GetString(76274)) Then
                candidateDeviceType = StringTable.GetString(68545)
            End If
            If candidateDeviceType = StringTable.GetString(68082) And candidateModel.ToUpper().Contains(StringTable.GetString(69995)) Then
                candidateDeviceType = StringTable.GetString(69995)
            End If
            ' The system description is null-checked before use, so a missing description simply
            ' falls back to testing the model alone. The NOT prevents rewriting a type that
            ' already has this value.
            If Not candidateDeviceType = StringTable.GetString(68587) AndAlso _
                (candidateModel.ToUpper.IndexOf(StringTable.GetString(68587)) >= 0 OrElse (candidateSysDescr IsNot Nothing AndAlso candidateSysDescr.ToUpper.IndexOf(StringTable.GetString(68587)) >= 0)) Then
                candidateDeviceType = StringTable.GetString(68587)
            End If
            If candidateDeviceType = StringTable.GetString(70861) And candidateModel.ToUpper.IndexOf(StringTable.GetString(26844)) >= 0 Then
                lIsDedicatedNetworkPrinter = True
                candidateDeviceType = StringTable.GetString(26844)
            End If
            ' Three conditions must all hold: the type, a model substring and an enabled channel
            ' option.
            If candidateDeviceType = StringTable.GetString(68199) Then
                If candidateModel.ToUpper().Contains(StringTable.GetString(73132)) Then
                    If Channel.EnabledOptions.Contains(StringTable.GetString(76315)) Then
                        candidateDeviceType = StringTable.GetString(72650)
                    End If
                End If
            End If
            If candidateDeviceType = StringTable.GetString(68545) Then
                If Channel.EnabledOptions.Contains(StringTable.GetString(76324)) Then
                    candidateDeviceType = StringTable.GetString(26844)
                End If
            End If
            'Assign
            Dim lResultVendorModel As String = GetResultVendorAndModel(candidateAddress, candidateCommunity, candidatePort, candidateDeviceType)
            ' Every report starts with these two sections, whatever the type. Each fragment is
            ' wrapped between its own opening table string and the closing string 23677 that all
            ' sections share.
            xResultXML &= StringTable.GetString(76331) & lResultVendorModel.Trim & StringTable.GetString(23677)
            xResultXML &= StringTable.GetString(76384) & Channel.HostName & StringTable.GetString(23677)
            Dim lModelName As String = Parser.ReadValue(candidateAddress, StringTable.GetString(76443), candidateCommunity, candidatePort, False, False, False, False, ValueKinds.[Enum].Default)
            Select Case Trim(UCase(candidateDeviceType))
                Case StringTable.GetString(68199)
                    xResultXML &= BuildReportText(candidateAddress, candidateCommunity, candidatePort, candidateModel, lIsNetworkPrinter)
                    xResultXML &= BuildValueSummary(candidateCommunity)
                    xResultXML &= CollectEntries(candidateAddress, candidateCommunity, candidatePort)
                Case StringTable.GetString(67512)
                    xResultXML &= StringTable.GetString(76491) & GetOwnVendorXML(candidateAddress, candidateCommunity, candidatePort) & StringTable.GetString(23677)
                    ' Unlike the other calls in this branch, this one passes the _port field as
                    ' well as candidatePort.
                    xResultXML &= Get_BackupPrinterStatusXML(candidateAddress, _port, lIsNetworkPrinter, candidateCommunity, candidatePort)
                    xResultXML &= StringTable.GetString(76526) & DeviceTypeResolver.GetDeviceTypeName(candidateAddress, candidateCommunity, candidatePort, Parser) & StringTable.GetString(23677)
                Case StringTable.GetString(70891)
                    xResultXML &= GetVendorXeroxXML(candidateAddress, candidateCommunity, candidatePort)
                Case StringTable.GetString(70155)
                    xResultXML &= ReadCounters(candidateAddress, candidateCommunity, candidatePort, candidateModel, lIsNetworkPrinter)
                Case StringTable.GetString(68545)
                    xResultXML &= BuildMeterReport(candidateAddress, candidateCommunity, candidatePort, candidateModel, lIsNetworkPrinter)
                    xResultXML &= GetExtraCountersXML(candidateAddress, candidateCommunity, candidatePort)
                Case StringTable.GetString(68204), StringTable.GetString(68215)
                    xResultXML &= FindFirstMatch(candidateAddress, candidateCommunity, Nothing)
                    xResultXML &= BuildPatternReport(candidateAddress, candidateCommunity, candidatePort)
                Case StringTable.GetString(73101)
                    ' The type-specific serial fragment is wrapped and appended only when
                    ' non-blank. The same branch then appends the vendor block that the 68587 case
                    ' uses.
                    Dim lSerialXml As String = ResolveValue(candidateAddress, candidateCommunity, candidatePort)
                    If Not lSerialXml.Trim = "" Then
                        xResultXML &= StringTable.GetString(76581) & lSerialXml & StringTable.GetString(23677)
                    End If
                    xResultXML &= GetVendorOkiXML(candidateAddress, candidateCommunity, candidatePort, candidateModel)
                Case StringTable.GetString(70861)
                    Dim summary As MeterSummary
                    ' Supported models get a MeterSummary built from the Parser. Other models fall
                    ' back to BuildSummary. Both paths then append FlattenPairs.
                    If TextValidator.IsSupportedModel(candidateModel) Then
                        summary = New MeterSummary(_isExtended, candidateModel, lIsNetworkPrinter, Parser, candidateCommunity)
                        xResultXML &= summary.BuildReport()
                    Else
                        xResultXML &= BuildSummary(candidateAddress, candidateCommunity, candidatePort, candidateDeviceType, candidateModel, lIsNetworkPrinter)
                    End If
                    xResultXML &= FlattenPairs(candidateAddress, candidateCommunity, candidatePort)
                Case StringTable.GetString(69995), StringTable.GetString(73110)
                    Dim printer As New LinePrinter(_isExtended, candidateModel, lIsNetworkPrinter, candidateAddress, _pageFetcher, Parser, candidateCommunity)
                    xResultXML &= printer.BuildReport()
                Case StringTable.GetString(70140)
                    xResultXML &= BuildSummary(candidateAddress, candidateCommunity, candidatePort, candidateModel)
                    If lIsClusterContainer Then
                        xResultXML &= CollectValues(candidateAddress, candidateCommunity, candidatePort, candidateModel, lIsNetworkPrinter)
                    End If
                Case StringTable.GetString(68587)
                    xResultXML &= GetVendorOkiXML(candidateAddress, candidateCommunity, candidatePort, candidateModel)
                Case StringTable.GetString(73132)
                    xResultXML &= BuildSummary2(candidateAddress, candidateCommunity, candidatePort, candidateModel, lIsNetworkPrinter)
                Case StringTable.GetString(72650)
                    xResultXML &= BuildReport(candidateAddress, candidateCommunity, candidatePort, candidateModel, lIsNetworkPrinter, lResultVendorModel)
                Case StringTable.GetString(68082)
                    xResultXML &= BuildSettingsString(candidateAddress, candidateCommunity, candidatePort, candidateModel, lIsNetworkPrinter)
                Case StringTable.GetString(70906)
                    xResultXML &= GetAlternateVendorXML(candidateAddress, candidateCommunity, candidatePort, candidateModel)
                Case StringTable.GetString(70170)
                    xResultXML &= GetVendorXML_OCE(candidateAddress, candidateCommunity, candidatePort, candidateModel)
                Case StringTable.GetString(26844)
                    xResultXML &= BuildSettings(candidateAddress, candidateCommunity, candidatePort, candidateModel, lIsNetworkPrinter, lIsDedicatedNetworkPrinter)
                    xResultXML &= BuildParameterText(candidateAddress, candidateCommunity, candidatePort)
                Case StringTable.GetString(68574)
                    xResultXML &= CollectFields(candidateAddress, candidateCommunity, candidatePort, candidateModel)
                    xResultXML &= CollectCookies(candidateAddress, candidateCommunity, candidatePort)
                    ' The fragment and its Statuses entry are added only when the read returns
                    ' something. The entry is recorded with the Alternate kind.
                    Dim lResult As String = Parser.ReadValue(candidateAddress, StringTable.GetString(76604), candidateCommunity, candidatePort, False, True, False, False, ValueKinds.[Enum].Default)
                    If Not String.IsNullOrEmpty(lResult) Then
                        xResultXML &= StringTable.GetString(76667) & lResult & StringTable.GetString(23677)
                        Statuses.Add(StringTable.GetString(76740), ValueKinds.[Enum].Alternate)
                    End If
                Case StringTable.GetString(76478)
                    xResultXML &= CollectSettings(candidateAddress, candidateCommunity, candidatePort, candidateModel)
                Case StringTable.GetString(43287)
                    xResultXML &= CollectHeaders(candidateAddress, candidateCommunity, candidatePort)
                    If ValueChecks.NeedsRetry(lModelName) Then
                        If FileChecks.SupportsAlternateModel(candidateModel) Then
                            lModelName = Parser.ReadValue(candidateAddress, StringTable.GetString(76811), candidateCommunity, candidatePort, False, False, False, False, ValueKinds.[Enum].Default)
                        End If
                    End If
                    Dim lIsExtendedModel As Boolean = FileChecks.IsExtendedModel(candidateModel)
                    If lIsExtendedModel OrElse FileChecks.IsBasicModel(candidateModel) Then
                        ' The request reads through the Parser via value and count delegates and
                        ' is built only for extended or basic models.
                        Dim records As New Global.Printing.PageRequest(candidateModel, lIsExtendedModel, New ReaderCallbacks.ValueGetter(AddressOf Parser.GetValue), New ReaderCallbacks.CountGetter(AddressOf Parser.GetCount), candidateCommunity)
                        For Each item As ReportItem In records.GetItems()
                            ' Each item is cast to both FieldEntry and Reading(Of String). An item
                            ' that is not both throws InvalidCastException, which empties the
                            ' whole report through the Catch.
                            xResultXML &= CType(item, FieldEntry).Name & StringTable.GetString(35317) & CType(item, Reading(Of String)).Value & StringTable.GetString(23677)
                            Statuses.Add(CType(item, FieldEntry).Name, CType(item, FieldEntry).Method)
                        Next
                    End If
                Case StringTable.GetString(70915)
                    xResultXML &= BuildEntries(candidateAddress, candidateCommunity, candidatePort)
            End Select

            ' From here on, sections are appended for every type. Each one is skipped when it is
            ' Nothing or blank, so absent data leaves no empty section.
            Dim lSerialNbr As String = ReadPrinterValue(candidateAddress, candidateDeviceType, candidateCommunity, candidatePort)
            If Not (lSerialNbr Is Nothing) Then
                If Not lSerialNbr.Trim = "" Then
                    xResultXML &= StringTable.GetString(76874) & lSerialNbr & StringTable.GetString(23677)
                End If
            End If
            ' CInt on a Boolean gives -1 for True and 0 for False, so a network printer passes -1
            ' here.
            Dim lOEMCode As String = RunQuery(candidateAddress, candidateDeviceType, candidateCommunity, candidatePort, CInt(lIsNetworkPrinter))
            If Not lOEMCode Is Nothing Then
                If Not lOEMCode.Trim = "" Then
                    xResultXML &= lOEMCode
                End If
            End If

            If lModelName IsNot Nothing Then
                If Not lModelName.Trim = "" Then
                    xResultXML &= StringTable.GetString(76899) & lModelName.Trim & StringTable.GetString(23677)
                End If
            End If
            If candidateSysDescr IsNot Nothing Then
                If Not candidateSysDescr.Trim = "" Then
                    xResultXML &= StringTable.GetString(76916) & candidateSysDescr.Trim & StringTable.GetString(23677)
                End If
            End If
            Dim lLeasedIP As String = ResolveValue(candidateAddress, candidateCommunity, candidatePort, candidateDeviceType)
            If Not lLeasedIP Is Nothing Then
                If Not lLeasedIP.Trim = "" Then
                    xResultXML &= StringTable.GetString(76969) & lLeasedIP.Trim & StringTable.GetString(23677)
                End If
            End If
            Dim lFaxIP As String = FormatRecords(candidateAddress, candidateDeviceType, candidateCommunity, candidatePort)
            If Not lFaxIP Is Nothing Then
                If Not lFaxIP.Trim = "" Then
                    xResultXML &= lFaxIP
                End If
            End If

            Dim lMediaXml As String = BuildMediaSummary(candidateAddress, candidateCommunity, candidatePort, candidateDeviceType)
            If Not lMediaXml Is Nothing Then
                If Not lMediaXml.Trim = "" Then
                    xResultXML &= lMediaXml
                End If
            End If

            Dim lStatusXml As String = GetDeviceStatusXML(candidateAddress, candidateDeviceType, lIsNetworkPrinter, candidateCommunity, candidateModel, candidatePort)
            If Not lStatusXml Is Nothing Then
                If Not lStatusXml.Trim = "" Then
                    xResultXML &= lStatusXml
                End If
            End If

            Dim lDetailsXml As String = GetDeviceDetailsXML(candidateAddress, candidateDeviceType, candidateCommunity, candidateModel, candidatePort)
            If Not lDetailsXml Is Nothing Then
                If Not lDetailsXml.Trim = "" Then
                    xResultXML &= lDetailsXml
                End If
            End If

            Dim lFormattedXml As String = FormatValue(candidateAddress, candidateDeviceType, candidateCommunity, candidateModel, candidatePort)
            If Not lFormattedXml Is Nothing Then
                If Not lFormattedXml.Trim = "" Then
                    xResultXML &= lFormattedXml
                End If
            End If

            Dim lResolvedXml As String = ResolveValue(candidateAddress, candidateDeviceType, candidateCommunity, candidatePort)
            If Not lResolvedXml Is Nothing Then
                If Not lResolvedXml.Trim = "" Then
                    xResultXML &= lResolvedXml
                End If
            End If

            ' The cache entry is emitted, and its method recorded, only when it carries text.
            Dim lUID As CacheEntry = RequestHandler.HandleRequest(candidateAddress, candidateCommunity, candidatePort, Parser)
            If Not String.IsNullOrEmpty(CacheEntry.GetText(lUID)) Then
                Statuses.Add(StringTable.GetString(76988), lUID.MethodUsed)
                xResultXML &= CacheEntry.XMLCaptureString(StringTable.GetString(77023), lUID)
            End If
        Catch ex As Exception
            ' Any failure logs the message and stack trace and discards everything built so far.
            ' Statuses entries added before the failure are not removed, so they can outlive the
            ' emptied report.
            _logger.TraceHelper(StringTable.GetString(77060), ex.Message)
            _logger.TraceHelper(ex.StackTrace)
            xResultXML = ""
        End Try
        Return xResultXML
    End Function


End Class
