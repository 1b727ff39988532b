Imports System.Text.RegularExpressions

Partial Public Class ReportBuilder2
    Implements IDisposable

#Region " Device details read for the scan result "

    ''' <summary>
    ''' Reads the device's location (MIB-II sysLocation), asset number (Entity MIB entPhysicalAssetID)
    ''' and serial number (Printer MIB prtGeneralSerialNumber); each read's state goes into Statuses
    ''' under the key the scan dictionary gives that value.
    ''' </summary>
    Public Sub GetLocationAndAsset(ByVal ipAddress As String, ByVal community As String, ByVal timeout As Integer, ByVal vendor As String, ByRef location As String, ByRef assetNumber As String, ByRef serialNumber As String)
        location = ReadIdentityValue(ipAddress, "1.3.6.1.2.1.1.6.0", community, timeout, "DEVICEINFO_LOCATION")
        assetNumber = ReadIdentityValue(ipAddress, "1.3.6.1.2.1.47.1.1.1.1.15.1", community, timeout, "DEVICEINFO_ASSETNUMBER")
        serialNumber = ReadIdentityValue(ipAddress, "1.3.6.1.2.1.43.5.1.1.17.1", community, timeout, "DEVICEINFO_SERIALNUMBER")
    End Sub

    ''' <summary>
    ''' The device's MIB-II system group as NAME=VALUE; pairs: its name, contact, up time and object
    ''' id. Values the device does not give are left out.
    ''' </summary>
    Public Function GetDeviceInfoList(ByVal ipAddress As String, ByVal vendor As String, ByVal community As String, ByVal timeout As Integer) As String
        Dim result As String = ""
        For Each item As String() In New String()() {New String() {"SYSNAME", "1.3.6.1.2.1.1.5.0"}, New String() {"SYSCONTACT", "1.3.6.1.2.1.1.4.0"}, New String() {"SYSUPTIME", "1.3.6.1.2.1.1.3.0"}, New String() {"SYSOBJECTID", "1.3.6.1.2.1.1.2.0"}}
            Dim value As String = ReadIdentityValue(ipAddress, item(1), community, timeout, "DEVICEINFO_" & item(0))
            If Not String.IsNullOrEmpty(value) Then result &= item(0) & "=" & value.Replace(";", ",").Replace("=", ":") & ";"
        Next
        Return result
    End Function

    Private Function ReadIdentityValue(ByVal ipAddress As String, ByVal oid As String, ByVal community As String, ByVal timeout As Integer, ByVal statusKey As String) As String
        Dim state As ValueKinds.[Enum]
        Dim value As String = Trim(Parser.GetValue(ipAddress, oid, community, timeout, False, False, False, False, state))
        Statuses(statusKey) = state
        Return value
    End Function

    ''' <summary>The device's alerts (Printer MIB alert table), as AlertReport sums them up.</summary>
    Public Function GetServiceCodes(ByVal ipAddress As String, ByVal vendor As String, ByVal community As String, ByVal description As String, ByVal timeout As Integer) As String
        Try
            Return New AlertReport(ipAddress, community, timeout, vendor, Parser).Summary()
        Catch ex As Exception
            _logger.WriteError(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Replaces each digit of a telephone number in the text with X: a run of at least seven digits
    ''' that may hold spaces, dots, dashes, brackets and a leading plus.
    ''' </summary>
    Public Function MaskPhoneNumbers(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        Return Regex.Replace(text, "\+?\(?\d[\d\s().-]{5,}\d", Function(number) Regex.Replace(number.Value, "\d", "X"))
    End Function

#End Region

#Region " Vendor fragments of RenderReport "

    ''' <summary>NAME, separator, VALUE, terminator for every pair with a value.</summary>
    Private Function FormatPairs(ByVal pairs As IEnumerable(Of KeyValuePair(Of String, String))) As String
        Dim result As String = ""
        For Each pair As KeyValuePair(Of String, String) In pairs
            If Not String.IsNullOrEmpty(pair.Value) AndAlso pair.Value <> StringTable.GetString(4414) Then
                result &= pair.Key & StringTable.GetString(35317) & pair.Value & StringTable.GetString(23677)
            End If
        Next
        Return result
    End Function

    ''' <summary>The vendor's combined and indexed values (ReportLoader).</summary>
    Private Function GetOwnVendorXML(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer) As String
        Return FormatPairs(New ReportLoader(ipAddress, community, port, Parser).Cache)
    End Function

    ''' <summary>The summary of the device's XML status page, read over HTTP.</summary>
    Private Function Get_BackupPrinterStatusXML(ByVal ipAddress As String, ByVal httpTimeout As Integer, ByVal isNetworkPrinter As Boolean, ByVal community As String, ByVal port As Integer) As String
        Return FormatPairs(New PrinterStatus(ipAddress, httpTimeout).GetPrinterSummary())
    End Function

    ''' <summary>The document, header, footer and paper settings of the device.</summary>
    Private Function GetVendorXeroxXML(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer) As String
        Return FormatPairs(New DocumentSettings(ipAddress, community, port, Parser).Cache) &
               FormatPairs(New HeaderSettings(ipAddress, community, port, Parser).Cache) &
               FormatPairs(New FooterSettings(ipAddress, community, port, Parser).Cache) &
               FormatPairs(New PaperSettingsPage(ipAddress, community, port, Parser).Cache)
    End Function

    ''' <summary>One count per combined description of the device table (RecordTableBuilder).</summary>
    Private Function GetExtraCountersXML(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer) As String
        Return FormatPairs(New RecordTableBuilder(ipAddress, community, port, Parser).Cache)
    End Function

    ''' <summary>The device's status values (StatusReport).</summary>
    Private Function GetVendorOkiXML(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByVal model As String) As String
        Return FormatPairs(New StatusReport(ipAddress, community, port, Parser).Cache)
    End Function

    ''' <summary>The device's status map with its common names (NormalizedSettings).</summary>
    Private Function GetAlternateVendorXML(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByVal model As String) As String
        Return FormatPairs(New NormalizedSettings(ipAddress, community, port, Parser).Cache)
    End Function

    ''' <summary>The device's error code and its description (ErrorCodeParser2).</summary>
    Private Function GetVendorXML_OCE(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByVal model As String) As String
        Return FormatPairs(New ErrorCodeParser2(ipAddress, community, port, Parser).Cache)
    End Function

    ''' <summary>The device's status (PrinterStatusDecoder).</summary>
    Private Function GetDeviceStatusXML(ByVal ipAddress As String, ByVal deviceType As String, ByVal isNetworkPrinter As Boolean, ByVal community As String, ByVal model As String, ByVal port As Integer) As String
        Return FormatPairs(New PrinterStatusDecoder(ipAddress, community, port, Parser).Cache)
    End Function

    ''' <summary>The device's model details (PrinterModelQuery).</summary>
    Private Function GetDeviceDetailsXML(ByVal ipAddress As String, ByVal deviceType As String, ByVal community As String, ByVal model As String, ByVal port As Integer) As String
        Return FormatPairs(New PrinterModelQuery(ipAddress, community, port, Parser).Cache)
    End Function

    ''' <summary>The manufacturer and model that the device's description gives.</summary>
    Private Function GetResultVendorAndModel(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByVal deviceType As String) As String
        Dim description As String = TextFilter.Clean(Parser.GetValue(ipAddress, "1.3.6.1.2.1.1.1.0", community, port, False, False, False, False))
        Return ResolveMessage(description, deviceType) & " " & NormalizeValue(description, deviceType)
    End Function

#End Region

#Region " Names of codes "

    ' The code names are part of the string table that is absent from the source, so every code is
    ' named as an unmapped one: the unmapped prefix and its number.
    Private Function GetCounterName(ByVal code As Integer, ByVal deviceType As String) As String
        Return StringTable.GetString(444) & code
    End Function

    Private Function GetUnitName(ByVal code As Integer) As String
        Return StringTable.GetString(444) & code
    End Function

    Private Function GetSupplyName(ByVal code As Integer) As String
        Return StringTable.GetString(444) & code
    End Function

#End Region

#Region " Helpers "

    ''' <summary>A fallback is read from the same host.</summary>
    Private Function GetFallbackKey(ByVal host As String) As String
        Return host
    End Function

    ''' <summary>
    ''' True when the model name holds the family name, any case. A blank model name is read from the
    ''' device's description first.
    ''' </summary>
    Private Function MatchesModel(ByVal modelName As String, ByVal family As String, ByVal ipAddress As String, ByVal community As String, ByVal port As Integer) As Boolean
        If String.IsNullOrEmpty(modelName) Then modelName = Parser.GetValue(ipAddress, "1.3.6.1.2.1.1.1.0", community, port, False, False, False, False)
        Return Not String.IsNullOrEmpty(family) AndAlso If(modelName, "").ToUpperInvariant().Contains(family.ToUpperInvariant())
    End Function

    ''' <summary>
    ''' A 4-byte IEEE single read as hex, most significant byte first ("41 20 00 00" is 10), rounded
    ''' to digits decimals.
    ''' </summary>
    Private Function ParseSingle(ByVal hexText As String, ByVal digits As Integer) As Single
        Dim bytes As Byte() = ResultItem.HexToBytes(hexText)
        If BitConverter.IsLittleEndian Then Array.Reverse(bytes)
        Return CSng(Math.Round(BitConverter.ToSingle(bytes, 0), digits))
    End Function

#End Region

End Class
