' Turns a printer supply report into string-keyed lists of values. The text is encoded to bytes,
' wrapped in a ReportCommandParser and loaded as an XmlConfig. ParseResponse then fills three
' stores in order: raw device identity values, computed values (account counters, OID-keyed
' readings and per-colour totals), and per-supply details read from OID nodes. At the end it
' flattens all three into Values, which holds the same list objects as the stores it copies from.
' Errors inside a parse are logged rather than thrown, so callers see only whatever state the
' parse reached.
Imports System.Xml

Public Class SupplyStatusReader
    ''' <summary>
    ''' Resultset from parse procedure when the resultset and the xokdat
    ''' both consist of information which requires a key
    ''' </summary>
    Public Structure SupplyDetails
        ''' <summary>
        ''' Holds the description text of each supply, keyed "Supplies_Description_" plus the supply
        ''' name. Like the other fields, it is Nothing until ReadSupplyDetails has run.
        ''' </summary>
        Public Statuses As Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' Holds the replacement time converted through UnixTimestamp, keyed "Supplies_Date_" plus
        ''' the supply name.
        ''' </summary>
        Public Timestamps As Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' Holds the cartridge serial number, keyed "Supplies_Description_" plus the supply name
        ''' plus "_Part_Number".
        ''' </summary>
        Public Details As Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' For replaceable supplies, holds capacity and level text. For other supplies, holds a
        ''' "percent (level/capacity)" string. Its "Supplies_Description_" keys overlap Statuses on
        ''' purpose and are combined by MergeSupplyDetails.
        ''' </summary>
        Public Levels As Dictionary(Of String, List(Of String))
    End Structure

    ''' <summary>
    ''' Its member names are compared exactly against the contact status text in ReadSupplyDetails,
    ''' so a status only maps to a level when its spelling and casing match a name here.
    ''' </summary>
    Private Enum LexmarkSupplyLevel
        Full
        NearFull
        Ok
        Low
        Empty
        Unknown
        Missing
        Defective
        Invalid
        Unsupported
        Uncalibrated
        Replace
    End Enum

#Region " Class declarations "
    ''' <summary>
    ''' Receives the message and stack trace of any exception that stops ParseResponse.
    ''' </summary>
    Private _logger As New EventLogger("SNMP.Parsers.PJL", "7.0.0.0")

    ''' <summary>
    ''' The flattened result of the last complete merge. Its lists are the same objects held in
    ''' _computedValues, _rawValues or the merged supply details, not copies.
    ''' </summary>
    Private _values As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Replaced by a new dictionary on every parse that gets past the result check. Its keys are
    ''' account-info names, OID suffixes such as ".1.10", and the colour totals.
    ''' </summary>
    Private _computedValues As New Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Starts as a structure whose dictionaries are Nothing, so SupplyData reads as empty fields
    ''' until a parse reaches ReadSupplyDetails.
    ''' </summary>
    Private _supplyData As New SupplyDetails

    ''' <summary>
    ''' Never cleared or replaced. A second parse therefore appends its values to the lists already
    ''' stored under the same keys.
    ''' </summary>
    Private _rawValues As New Dictionary(Of String, List(Of String))

#End Region

#Region " Property declarations "
    ''' <summary>
    ''' Returns the live dictionary, so a caller that changes it or its lists also changes the lists
    ''' shared with the other stores.
    ''' </summary>
    Public ReadOnly Property Values() As Dictionary(Of String, List(Of String))
        Get
            Return _values
        End Get
    End Property

    Public ReadOnly Property ComputedValues() As Dictionary(Of String, List(Of String))
        Get
            Return _computedValues
        End Get
    End Property

    ''' <summary>
    ''' The structure is returned by value, but its four dictionaries are still the instance's own
    ''' objects.
    ''' </summary>
    Public ReadOnly Property SupplyData() As SupplyDetails
        Get
            Return _supplyData
        End Get
    End Property

    Public ReadOnly Property RawValues() As Dictionary(Of String, List(Of String))
        Get
            Return _rawValues
        End Get
    End Property

#End Region

#Region " Method declarations "
    ''' <summary>
    ''' Convenience entry point: parses raw report text and returns Values. That result is the
    ''' previous parse's content if this parse fails before the merge step.
    ''' </summary>
    Public Function ParseSupplyText(ByVal text As String) As Dictionary(Of String, List(Of String))
        ' Code page 1252 gives one byte per character. A character it cannot represent is replaced
        ' by the encoder's fallback character rather than raising an error.
        Dim parser As New ReportCommandParser(System.Text.Encoding.GetEncoding(1252).GetBytes(text))
        Me.ParseResponse(parser)
        Return Values
    End Function

    ''' <summary>
    ''' Parse the response into a resultset.
    ''' </summary>
    ''' <param name="response">The SNMP response</param>
    Public Sub ParseResponse(ByVal response As ReportCommandParser)
        Try
            ' When the parser reports an error or an empty result, no field is touched and the
            ' previous parse's results remain visible.
            If Not response.HasError Then
#Region " Resultset validation "
                If Not String.IsNullOrEmpty(response.Result) Then
#End Region

                    Dim config As XmlConfig = XmlConfig.Load(response)

                    Dim deviceInfoMap = GetDeviceInfoMap()
                    For Each kvp In deviceInfoMap
                        ' Each device-info key is also the path looked up in the XML, and empty
                        ' lookups add nothing.
                        Me.AddValue(Me._rawValues, config, kvp.Key, kvp.Value)
                    Next

                    ' Account counters form the new computed dictionary, and the OID readings
                    ' below are added into it. The Sum functions therefore see both kinds of key.
                    Me._computedValues = Me.ParseAccountInfo(config)

                    Dim oidMap = GetOidMap()
                    For Each kvp In oidMap
                        ' The key stored is the OID suffix, while the mapped name is the path
                        ' passed to XmlConfig.GetValue. This is why the Sum functions look values
                        ' up by OID.
                        Me.AddValue(Me._computedValues, config, kvp.Key, kvp.Value)
                    Next

                    ' A non-numeric count makes CDbl throw inside the Sum functions. That aborts
                    ' the whole parse, so nothing reaches _values; the Sum functions pass over
                    ' a supply description that is no number. Each total is only written when
                    ' at least one of its source keys exists.
                    Dim cyan As Integer? = Me.SumCyanCount(Me._computedValues)
                    If (cyan.HasValue) Then
                        If Not (Me._computedValues.ContainsKey("CYAN")) Then Me._computedValues.Add("CYAN", New List(Of String))
                        Me._computedValues("CYAN").Add(cyan)
                    End If
                    Dim magenta As Integer? = Me.SumMagentaCount(Me._computedValues)
                    If (magenta.HasValue) Then
                        If Not (Me._computedValues.ContainsKey("MAGENTA")) Then Me._computedValues.Add("MAGENTA", New List(Of String))
                        Me._computedValues("MAGENTA").Add(magenta)
                    End If
                    ' The yellow total is the sum of the cyan and magenta totals. With cyan 5 and
                    ' magenta absent it is 5, and it stays empty only when both are empty.
                    Dim yellow As Integer? = Me.CombineCounts(cyan, magenta)
                    If (yellow.HasValue) Then
                        If Not (Me._computedValues.ContainsKey("YELLOW")) Then Me._computedValues.Add("YELLOW", New List(Of String))
                        Me._computedValues("YELLOW").Add(yellow)
                    End If
                    Dim black As Integer? = Me.SumBlackCount(Me._computedValues)
                    If (black.HasValue) Then
                        If Not (Me._computedValues.ContainsKey("BLACK")) Then Me._computedValues.Add("BLACK", New List(Of String))
                        Me._computedValues("BLACK").Add(black)
                    End If

                    ' Runs after the colour totals; its result is kept in _supplyData and merged
                    ' below.
                    Me._supplyData = Me.ReadSupplyDetails(config)

                    ' Values is cleared only once every earlier step has succeeded. A failure
                    ' before this line leaves the old Values intact.
                    Me._values.Clear()
                    For Each kvp As KeyValuePair(Of String, List(Of String)) In Me._computedValues
                        ' Dictionary.Add throws if the same key arrives from two stores. The catch
                        ' then leaves Values holding only the entries added before that key.
                        Me._values.Add(kvp.Key, kvp.Value)
                    Next
                    For Each kvp As KeyValuePair(Of String, List(Of String)) In Me.MergeSupplyDetails(Me._supplyData)
                        Me._values.Add(kvp.Key, kvp.Value)
                    Next
                    For Each kvp As KeyValuePair(Of String, List(Of String)) In Me._rawValues
                        Me._values.Add(kvp.Key, kvp.Value)
                    Next
                End If
            End If
        Catch ex As Exception
            ' The exception is logged under this code and swallowed, so the caller gets no signal
            ' beyond the state of the properties.
            Me._logger.LogError("53939", ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Statuses, Timestamps and Details must not share a key, because Add throws on a
    ''' duplicate and ParseResponse then stops merging. Levels values under a key that is
    ''' already present are appended to a new combined list.
    ''' </summary>
    Private Function MergeSupplyDetails(ByVal details As SupplyDetails) As Dictionary(Of String, List(Of String))
        ' Statuses, Timestamps and Details are copied first, so a combined Levels entry lists
        ' their values before the Levels values.
        Dim merged As New Dictionary(Of String, List(Of String))

        For Each kvp In details.Statuses
            merged.Add(kvp.Key, kvp.Value)
        Next
        For Each kvp In details.Timestamps
            merged.Add(kvp.Key, kvp.Value)
        Next
        For Each kvp In details.Details
            merged.Add(kvp.Key, kvp.Value)
        Next
        For Each kvp In details.Levels
            If merged.ContainsKey(kvp.Key) Then
                ' A new list is built so the Statuses list inside _supplyData is not extended. For
                ' example, {"Black Toner"} plus {"Toner_Cartridge__100__Remaining"} gives a
                ' two-item list.
                Dim combined As New List(Of String)(merged(kvp.Key))
                combined.AddRange(kvp.Value)
                merged(kvp.Key) = combined
            Else
                merged.Add(kvp.Key, kvp.Value)
            End If
        Next

        Return merged
    End Function

    Private Function GetDeviceInfoMap() As Dictionary(Of String, String)
        ' A Static local in an instance method belongs to that instance. The map is built on the
        ' first call and reused afterwards, and rebuilt only if it is missing or empty.
        Static deviceInfoMap As Dictionary(Of String, String)
        If (deviceInfoMap Is Nothing OrElse _
         deviceInfoMap.Count <= 0) Then

            deviceInfoMap = New Dictionary(Of String, String)

            'Dev Info
            deviceInfoMap.Add("DalmeBex_NetBIOSName", "DalmeBex_NetBIOSName")
            ' Key and path are the same text, so each raw value is stored under the name it was
            ' read by.
            deviceInfoMap.Add("DalmeBex_InternalUniqueID", "DalmeBex_InternalUniqueID")
        End If
        Return deviceInfoMap
    End Function
    Private Function GetOidMap() As Dictionary(Of String, String)
        ' Built once per instance like the device-info map. Each entry pairs an OID suffix (the
        ' stored key) with the path looked up in the XML.
        Static oidMap As Dictionary(Of String, String)
        If (oidMap Is Nothing OrElse _
         oidMap.Count <= 0) Then

            oidMap = New Dictionary(Of String, String)

            oidMap.Add(".1.3.51", "Serial_Number")
            oidMap.Add(".1.10", "lexmarkLifetimePageCount")

            oidMap.Add(".1.1.1.3", "Toner_Cartridge__100__Remaining_CYAN_100_Percent")
            oidMap.Add(".1.1.2.1", "Supplies_Date_CYAN")
            oidMap.Add(".1.1.3.1", "Supplies_Description_CYAN")

            oidMap.Add(".1.2.1.3", "Toner_Cartridge__100__Remaining_MAGENTA_100_Percent")
            oidMap.Add(".1.2.2.1", "Supplies_Date_MAGENTA")
            oidMap.Add(".1.2.3.1", "Supplies_Description_MAGENTA")

            oidMap.Add(".1.3.1.3", "Toner_Cartridge__100__Remaining_YELLOW_100_Percent")
            oidMap.Add(".1.3.2.1", "Supplies_Date_YELLOW")
            oidMap.Add(".1.3.3.1", "Supplies_Description_YELLOW")

            oidMap.Add(".1.4.1.3", "Toner_Cartridge__100__Remaining_BLACK_100_Percent")
            oidMap.Add(".1.4.2.1", "Supplies_Date_BLACK")
            oidMap.Add(".1.4.3.1", "Supplies_Description_BLACK")

            ' The Sum functions read several of these keys, including ".1.10" and ".1.4.8", as
            ' numeric counts.
            oidMap.Add(".1.4.8", "Pages_Printed_-_Total")

        End If
        Return oidMap
    End Function

    Private Function ParseAccountInfo(ByVal config As XmlConfig) As Dictionary(Of String, List(Of String))
        ' Selects every OID node under this parent at any depth; each such node is read as one
        ' account counter.
        Dim nodes As XmlNodeList = XmlConfig.SelectNodes(config, "descendant::OID[@parent='.1.3.6.1.4.1.641.2.1.2.3.8.1']")
        Dim result As New Dictionary(Of String, List(Of String))

        ' A failed Integer.Parse or lookup ends the loop silently, and the counters gathered so
        ' far are returned.
        Try
            If Not nodes Is Nothing Then
                For Each node As XmlNode In nodes
                    ' The "value" field names the supply and the "index" field carries the count.
                    ' A node missing either is skipped.
                    Dim code As String = XmlConfig.GetValue(node.OuterXml, "value")
                    Dim count As String = XmlConfig.GetValue(node.OuterXml, "index")
                    If (Not String.IsNullOrEmpty(code)) Then
                        If (Not String.IsNullOrEmpty(count)) Then
                            ' For example, code "TC1" gives the key
                            ' "Account_Information_Storage_Data_Supplies_Date_Cyan". Codes that
                            ' MapSupplyName sends to the same name share one key.
                            Dim key = "Account_Information_Storage_Data_" & Me.MapSupplyName(code)
                            If (Not result.ContainsKey(key)) Then
                                result.Add(key, New List(Of String)(New String() {count}))
                            Else
                                ' Repeated keys are summed as integers. Counts "3" then "4" under
                                ' one key leave the single item "7". The first count is stored
                                ' unparsed, so it is checked only when a second one arrives.
                                result(key) = New List(Of String)(New String() {CStr(Integer.Parse(result(key).ToArray()(0)) + Integer.Parse(count))})
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Return result
    End Function
    Private Function ReadSupplyDetails(ByVal config As XmlConfig) As SupplyDetails
        ' Each OID node under this parent describes one supply. The dictionaries are created up
        ' front so an empty node list still yields four empty dictionaries.
        Dim nodes As XmlNodeList = XmlConfig.SelectNodes(config, "descendant::OID[@parent='.1.3.6.1.4.1.641.2.1.2.4']")
        Dim result As New SupplyDetails
        result.Statuses = New Dictionary(Of String, List(Of String))
        result.Timestamps = New Dictionary(Of String, List(Of String))
        result.Details = New Dictionary(Of String, List(Of String))
        result.Levels = New Dictionary(Of String, List(Of String))

        Try
            If Not nodes Is Nothing Then
                For Each node As XmlNode In nodes
                    Dim isReplaceable As Boolean = False
                    Dim index As String = XmlConfig.GetValue(node.OuterXml, "index")
                    If Not String.IsNullOrEmpty(index) Then
                        Dim supplyName As String

                        ' Matching is on the upper-cased text. For example, "Black Cartridge"
                        ' becomes the supply name "BLACK" and is treated as replaceable.
                        If index.ToUpper.Contains("CARTRIDGE") OrElse _
                         index.ToUpper.Contains("CUSTOMER REPLACEABLE") Then
                            If Not index.ToUpper.Contains("NON-") Then 'only replaceable consumables used for current iteration, to be skipped if only non-replaceable consumables are displayed
                                supplyName = index.ToUpper.Replace("CARTRIDGE", "").Replace("CUSTOMER REPLACEABLE", "").Trim
                                isReplaceable = True
                            Else
                                Continue For 'index contains "NON-" => non-replaceable consumable => skip it
                            End If
                        Else
                            ' Names without the markers keep the device's original casing, so
                            ' their keys differ from the upper-cased replaceable names.
                            supplyName = index
                        End If

                        Dim valueNodes As XmlNodeList = XmlConfig.SelectNodes(node.OuterXml, "descendant::value:Integer")
                        If Not valueNodes Is Nothing Then
                            If valueNodes.Count > 0 Then
                                ' Only the last integer value node of a supply is read; earlier
                                ' ones are ignored.
                                Dim lastNodeXml As String = valueNodes.Item(valueNodes.Count - 1).OuterXml
                                Dim valueIndex As String = XmlConfig.GetValue(lastNodeXml, "index")
                                Dim replacedDate As String = XmlConfig.GetValue(lastNodeXml, "value")
                                If Not String.IsNullOrEmpty(replacedDate) Then
                                    Dim epoch As New DateTime(1970, 1, 1)
                                    ' The value is taken as seconds after the Unix epoch, read
                                    ' back as UTC and stored in UnixTimestamp's form.
                                    replacedDate = New UnixTimestamp(DateTime.Parse(epoch.AddSeconds(replacedDate), Nothing, System.Globalization.DateTimeStyles.AssumeUniversal)).Value
                                End If
                                Dim serialNumber As String = XmlConfig.GetValue(lastNodeXml, "P:lexmarkCartridgeSerialNumber")
                                If Not String.IsNullOrEmpty(serialNumber) Then
                                    serialNumber &= ""
                                End If
                                Dim description As String = XmlConfig.GetValue(lastNodeXml, "P:prtConsoleDescription")
                                Dim level As String = XmlConfig.GetValue(lastNodeXml, "P:prtMarkerSuppliesLevel")
                                ' When no numeric level is reported, the contact status is turned
                                ' into level text. A status that is not an enum name leaves the
                                ' level empty, and no level entry is then written.
                                If String.IsNullOrEmpty(level) Then
                                    Dim contactStatus As String = XmlConfig.GetValue(lastNodeXml, "P:lexmarkCxContactStatus")
                                    If Not String.IsNullOrEmpty(contactStatus) Then
                                        ' Names are compared exactly, so "ok" would not match Ok.
                                        ' Unknown, Missing and the other unlisted names fall to
                                        ' the 100-percent text in Case Else.
                                        If New List(Of String)(System.Enum.GetNames(GetType(LexmarkSupplyLevel))).Contains(contactStatus) Then
                                            Select Case CType(System.Enum.Parse(GetType(LexmarkSupplyLevel), contactStatus), LexmarkSupplyLevel)
                                                Case LexmarkSupplyLevel.Full, _
                                                 LexmarkSupplyLevel.NearFull, _
                                                 LexmarkSupplyLevel.Ok
                                                    level = "Toner_Cartridge__100__Remaining"
                                                Case LexmarkSupplyLevel.Empty, _
                                                 LexmarkSupplyLevel.Replace
                                                    level = "Supplies_Level_0_Percent"
                                                Case LexmarkSupplyLevel.Low
                                                    level = "Supplies_Level_50_Percent"
                                                Case Else
                                                    level = "Toner_Cartridge__100__Remaining"
                                            End Select
                                        End If
                                    End If
                                End If
                                Dim capacity As String = XmlConfig.GetValue(lastNodeXml, "P:lexmarkCxCapacity")
                                ' Replaceable supplies therefore always get a capacity entry, even
                                ' when the device reports none.
                                If String.IsNullOrEmpty(capacity) Then capacity = "Toner_Cartridge__100__Remaining"

                                If isReplaceable Then

                                    ' This key equals the Statuses key for the same supply, so
                                    ' after merging that list holds the description followed by
                                    ' the capacity.
                                    Me.AddValue(result.Levels, String.Concat("Supplies_Description_", supplyName), capacity)
                                    Me.AddValue(result.Levels, String.Concat("Toner_Cartridge__Remaining_", supplyName), level)
                                Else
                                    Dim levelInfo As String
                                    Dim parsedValue As Integer = 0
                                    ' Non-replaceable supplies get a level entry only when both
                                    ' level and capacity parse as whole numbers; otherwise no
                                    ' Levels entry is made.
                                    If Integer.TryParse(level, parsedValue) Then
                                        parsedValue = 0
                                        If Integer.TryParse(capacity, parsedValue) Then
                                            ' A negative level counts as 0. Level 250 with
                                            ' capacity 1000 gives "25.00 (250/1000)", and level -2
                                            ' gives "0.00 (-2/1000)".
                                            Dim percent = Format(IIf(CDbl(level) < 0, 0, level) / capacity * 100, "f2")
                                            levelInfo = String.Format("{0} ({1}/{2})", percent, level, capacity)
                                            Me.AddValue(result.Levels, String.Concat("Toner_Cartridge__Remaining_", supplyName), levelInfo)
                                        End If
                                    End If

                                End If

                                ' Empty description, date or serial values are dropped by
                                ' AddValue, and repeated supply names append to the existing
                                ' lists.
                                Me.AddValue(result.Statuses, String.Concat("Supplies_Description_", supplyName), description)
                                Me.AddValue(result.Timestamps, String.Concat("Supplies_Date_", supplyName), replacedDate)
                                Me.AddValue(result.Details, String.Concat("Supplies_Description_", supplyName, "_Part_Number"), serialNumber)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Maps an account-info supply code to the suffix of its key. Several codes share a suffix, and
    ''' ParseAccountInfo adds their counts together.
    ''' </summary>
    Private Function MapSupplyName(ByVal code As String) As String
        Select Case code
            Case "PC_KIT1" : Return "Drum_Cartridge_Date_KIT1"
            Case "PC_KIT2" : Return "Drum_Cartridge_Date_KIT2"
            Case "PC_KIT3" : Return "Drum_Cartridge_Date_KIT3"
            Case "black_MICR_cartridge" : Return "Micr_Cartridge"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Toner_Cartridge_Date_"
            Case "" : Return "Image_Transfer_Roller_Date_"

            Case "K3" : Return "Supplies_Date_KIT3"
            Case "K2" : Return "Supplies_Date_KIT2"
            Case "K1" : Return "Supplies_Date_KIT1"
            Case "K0" : Return "Supplies_Date_KIT0"

            Case "PC1" : Return "Supplies_Date_PC1"
            Case "PC2" : Return "Supplies_Date_PC2"
            Case "PC3" : Return "Supplies_Date_PC3"
            Case "PC4" : Return "Supplies_Date_PC4"

            Case "TB2" : Return "Supplies_Date"
            ' TC1, TC2 and TC3 all yield the same suffix, so their counters end up in one summed
            ' entry.
            Case "TC1" : Return "Supplies_Date_Cyan"
            Case "TC2" : Return "Supplies_Date_Cyan"
            Case "TC3" : Return "Supplies_Date_Cyan"
            Case "TM1" : Return "Supplies_Date_Magenta"
            Case "TM2" : Return "Supplies_Date_Magenta"
            Case "TM3" : Return "Supplies_Date_Magenta"
            Case "TY1" : Return "Supplies_Date_Yellow"
            Case "TY2" : Return "Supplies_Date_Yellow"
            Case "TY3" : Return "Supplies_Date_Yellow"
            Case "TK1" : Return "Supplies_Date"
            Case "TK2" : Return "Supplies_Date"
            Case "TK3" : Return "Supplies_Date"
            Case "TK4" : Return "Supplies_Date"
            Case "TK5" : Return "Supplies_Date"
            Case "TK6" : Return "Supplies_Date"

            Case "W2" : Return "Supplies_Date_Waste_Cartridge"

            Case "LC4" : Return "Laser_Disk_3_Toner_Cartridge_Date"
            Case "LC3" : Return "Laser_Disk_2_Toner_Cartridge_Date"
            Case "LC2" : Return "Laser_Disk_1_Toner_Cartridge_Date"
            Case "LC1" : Return "Laser_Disk_0_Toner_Cartridge_Date"

            Case "DV" : Return "Drum_Cartridge_Date"

            Case "PC_KIT1" : Return "Drum_Cartridge_Date_PC_KIT1"
            Case "PC_KIT2" : Return "Drum_Cartridge_Date_PC_KIT2"
            Case "PC_KIT3" : Return "Drum_Cartridge_Date_PC_KIT3"
            Case "KIT" : Return "Toner_Cartridge_Date"

            Case "internal" : Return "Toner_Cartridge_Date"
            Case "black_cartridge" : Return "Toner_Cartridge_Date"
            Case "cyan_cartridge" : Return "Toner_Cartridge_Date_CYAN"
            Case "magenta_cartridge" : Return "Toner_Cartridge_Date_MAGENTA"
            Case "yellow_cartridge" : Return "Toner_Cartridge_Date_YELLOW"
            Case "waste_toner" : Return "Toner_Cartridge_Date"
            Case "PTD" : Return "Toner_Cartridge_Date_PTD"
            Case "SV" : Return "Toner_Cartridge_Date_SV"
            Case "MFS" : Return "Toner_Cartridge_Date_MFS"
            Case "PF" : Return "Toner_Cartridge_Date_PF"

            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return "Supplies_Date_Magenta"
            Case "" : Return "Supplies_Date_Yellow"
            Case "" : Return "Supplies_Date_Yellow"
            Case "" : Return "Supplies_Date_Yellow"
            Case "" : Return "Supplies_Date"
            Case "" : Return "Supplies_Date"
            Case "" : Return "Supplies_Date"
            Case "" : Return "Supplies_Date"
            Case "" : Return "Supplies_Date"
            Case "" : Return "Supplies_Date"
            Case "" : Return "Supplies_Date_Waste_Cartridge"
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return ""
            Case "" : Return "Supplies_Date"

            Case Else
                ' Any code not listed shares this suffix, so unlisted codes are all summed into
                ' one "Supplies_Date" counter.
                Return "Supplies_Date"
        End Select

    End Function

    ''' <summary>
    ''' Sums the first item of each listed OID entry. The result is Nothing when none of the keys
    ''' exists, which stops ParseResponse from writing a total.
    ''' </summary>
    Private Function SumCyanCount(ByVal counts As Dictionary(Of String, List(Of String))) As Integer?
        Dim cyan As Integer?
        If (counts.ContainsKey(".1.10")) Then
            If (Not counts(".1.10") Is Nothing) Then
                If (Not cyan.HasValue) Then
                    cyan = 0
                End If
                ' CDbl yields a Double, and the sum is converted back to Integer? on assignment,
                ' so a fractional reading is rounded.
                cyan += CDbl(counts(".1.10")(0))
            End If
        End If
        If (counts.ContainsKey(".1.1.2.1")) Then
            If (Not counts(".1.1.2.1") Is Nothing) Then
                If (Not cyan.HasValue) Then
                    cyan = 0
                End If
                cyan += CDbl(counts(".1.1.2.1")(0))
            End If
        End If
        If (counts.ContainsKey(".1.2.1.3")) Then
            If (Not counts(".1.2.1.3") Is Nothing) Then
                If (Not cyan.HasValue) Then
                    cyan = 0
                End If
                cyan += CDbl(counts(".1.2.1.3")(0))
            End If
        End If
        Return cyan
    End Function
    ''' <summary>
    ''' Works the same way as SumCyanCount over its own keys. The ".1.1.3.1" entry is added only
    ''' when IsNumeric accepts it, the other entries are converted without that check.
    ''' </summary>
    Private Function SumMagentaCount(ByVal counts As Dictionary(Of String, List(Of String))) As Integer?
        Dim magenta As Integer?
        If (counts.ContainsKey(".1.1.1.3")) Then
            If (Not counts(".1.1.1.3") Is Nothing) Then
                If (Not magenta.HasValue) Then
                    magenta = 0
                End If
                magenta += CDbl(counts(".1.1.1.3")(0))
            End If
        End If
        If (counts.ContainsKey(".1.1.3.1")) Then
            If (Not counts(".1.1.3.1") Is Nothing) AndAlso IsNumeric(counts(".1.1.3.1")(0)) Then
                If (Not magenta.HasValue) Then
                    magenta = 0
                End If
                magenta += CDbl(counts(".1.1.3.1")(0))
            End If
        End If
        If (counts.ContainsKey(".1.2.2.1")) Then
            If (Not counts(".1.2.2.1") Is Nothing) Then
                If (Not magenta.HasValue) Then
                    magenta = 0
                End If
                magenta += CDbl(counts(".1.2.2.1")(0))
            End If
        End If
        Return magenta
    End Function
    ''' <summary>
    ''' Adds two optional totals, treating a missing one as absent rather than zero. First 5 and
    ''' second 3 give 8, Nothing and 3 give 3, and both Nothing give Nothing.
    ''' </summary>
    Private Function CombineCounts(ByVal first As Integer?, ByVal second As Integer?) As Integer?
        Dim total As Integer?
        If (first.HasValue) Then
            total = first
        End If
        If (second.HasValue) Then
            If (Not total.HasValue) Then
                total = 0
            End If
            total = total + second
        End If
        Return total
    End Function
    ''' <summary>
    ''' Sums five OID entries. Only ".1.2.3.1" and ".1.3.3.1" are checked with IsNumeric first; the
    ''' others go straight to CDbl.
    ''' </summary>
    Private Function SumBlackCount(ByVal counts As Dictionary(Of String, List(Of String))) As Integer?
        Dim black As Integer?
        If (counts.ContainsKey(".1.2.3.1")) Then
            If (Not counts(".1.2.3.1") Is Nothing) AndAlso IsNumeric(counts(".1.2.3.1")(0)) Then
                If (Not black.HasValue) Then
                    black = 0
                End If
                black += CDbl(counts(".1.2.3.1")(0))
            End If
        End If
        If (counts.ContainsKey(".1.3.1.3")) Then
            If (Not counts(".1.3.1.3") Is Nothing) Then
                If (Not black.HasValue) Then
                    black = 0
                End If
                black += CDbl(counts(".1.3.1.3")(0))
            End If
        End If
        If (counts.ContainsKey(".1.3.2.1")) Then
            If (Not counts(".1.3.2.1") Is Nothing) Then
                If (Not black.HasValue) Then
                    black = 0
                End If
                black += CDbl(counts(".1.3.2.1")(0))
            End If
        End If
        If (counts.ContainsKey(".1.3.3.1")) Then
            If (Not counts(".1.3.3.1") Is Nothing) AndAlso IsNumeric(counts(".1.3.3.1")(0)) Then
                If (Not black.HasValue) Then
                    black = 0
                End If
                black += CDbl(counts(".1.3.3.1")(0))
            End If
        End If
        If (counts.ContainsKey(".1.4.8")) Then
            If (Not counts(".1.4.8") Is Nothing) Then
                If (Not black.HasValue) Then
                    black = 0
                End If
                black += CDbl(counts(".1.4.8")(0))
            End If
        End If
        Return black
    End Function

    ''' <summary>
    ''' Looks up the path in the loaded XML and stores the result under the key through the second
    ''' overload. Empty lookups leave the target unchanged.
    ''' </summary>
    Private Sub AddValue(ByRef target As Dictionary(Of String, List(Of String)), ByVal config As XmlConfig, ByVal key As String, ByVal path As String)
        Dim value As String = XmlConfig.GetValue(config, path)

        ' String.Equals is an exact, case-sensitive comparison, so only a key with exactly this
        ' text is treated as a seconds count.
        If key.Equals("Pages_Printed_-_Total") Then
            If Not String.IsNullOrEmpty(value) Then
                ' The epoch is marked as UTC before the seconds are added, so the UnixTimestamp is
                ' built from a UTC time.
                Dim epoch As DateTime = DateTime.SpecifyKind(New DateTime(1970, 1, 1), DateTimeKind.Utc)
                value = New UnixTimestamp(epoch.AddSeconds(value)).Value
            End If
        End If
        Me.AddValue(target, key, value)
    End Sub
    ''' <summary>
    ''' Null or empty values are never stored. Any key present therefore has at least one non-empty
    ''' value, and a repeated key appends to its list.
    ''' </summary>
    Private Sub AddValue(ByVal target As Dictionary(Of String, List(Of String)), ByVal key As String, ByVal value As String)
        If (Not String.IsNullOrEmpty(value)) Then
            If (target.ContainsKey(key)) Then
                target(key).Add(value)
            Else
                target.Add(key, New List(Of String)(New String() {value}))
            End If
        End If
    End Sub
#End Region

End Class
