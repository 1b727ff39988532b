' Builds and round-trips the XML payload of a device scan. A ScanData holds a creation stamp, host
' details and a list of Device entries, and each Device holds a DeviceMetricCollection of named
' metrics plus a list of printer alert errors. A caller constructs ScanData with host and version
' details, passes each scanned metric collection to AddScanItem, and then calls Serialize;
' Deserialize reverses this. AddScanItem lifts the device id and scan time out of the collection
' into the Device. XmlSerializer handles the outer types, while DeviceMetricCollection sets its
' own element layout through WriteXml and ReadXml, which must stay in step on every element and
' attribute name.
Option Explicit On

Imports System
Imports System.Xml.Serialization
Imports System.Xml
Imports System.IO
Imports System.Collections
Imports DalmeBex.Common
Imports System.Collections.Generic
Imports FirmwareUpdate

Namespace DalmeBex.DCA.Transmission

    ''' <summary>
    ''' Root of the payload: its public fields become child elements when XmlSerializer writes it,
    ''' so renaming a field changes the XML that Deserialize expects.
    ''' </summary>
    <Serializable()> Public Class ScanData
        ''' <summary>
        ''' Set by the full constructor: the Format pattern gives a 14-digit date and time with a
        ''' literal T and a trailing Z, followed by the UTC offset with its colon and seconds
        ''' removed. It stays Nothing when the parameterless constructor is used or the constructor
        ''' fails first.
        ''' </summary>
        Public Created As String
        Public HostInfo As HostInfo
        ''' <summary>
        ''' Filled by AddScanItem with one Device per accepted metric collection, in the order they
        ''' were added.
        ''' </summary>
        Public Devices As List(Of Device)

        ''' <summary>
        ''' Shared by all instances; AddScanItem and Deserialize both log their failures here and
        ''' then swallow them.
        ''' </summary>
        Private Shared Log As New Logger("DalmeBex.DCA.Transmission", "_Default")

        ''' <summary>
        ''' XmlSerializer needs this parameterless form to create instances during Deserialize. It
        ''' sets only the device list, so HostInfo and Created stay Nothing until they are filled
        ''' from the XML.
        ''' </summary>
        Public Sub New()
            Devices = New List(Of Device)
        End Sub


        Public Sub New(ByVal ServerURL As String, ByVal DCABaseVersion As String, ByVal DCAEngineVersion As String, ByVal MaskHostPrivateInfo As Boolean)
            Devices = New List(Of Device)
            ' Any exception in this block is swallowed, and the fields after the failing step stay
            ' unassigned. Devices is created before the Try, so AddScanItem still works after such
            ' a failure.
            Try
                HostInfo = New HostInfo(ServerURL, MaskHostPrivateInfo)
                HostInfo.DCABaseVersion = DCABaseVersion
                HostInfo.DCAEngineVersion = DCAEngineVersion

                ' Endpoint discovery results are attached only when private host info is not
                ' masked.
                If MaskHostPrivateInfo = False Then
                    HostInfo.DiscoveredEndpoints = DCASettings.GetInstance.DiscoveredEndpoints.ToArray()
                End If
                Dim tz As String
                tz = TimeZone.CurrentTimeZone.GetUtcOffset(Now).ToString
                ' The TimeSpan text 05:30:00 is cut at its last colon to 05:30, and the colon is
                ' dropped to give 0530. A negative offset -05:00:00 gives -0500 and a zero offset
                ' gives 0000; positive offsets get no plus sign.
                tz = tz.Substring(0, tz.LastIndexOf(":")).Replace(":", "")
                Created = Format(Now, "yyyyMMddTHHmmssZ") & tz
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Turns one device's metric collection into a Device and appends it. The caller's
        ''' collection is changed in place: it loses its SCANTIME and DEVICEID entries and then
        ''' becomes the Device's Data.
        ''' </summary>
        Public Sub AddScanItem(ByVal newScanItem As DeviceMetricCollection)
            Try
                ' A collection whose DEVICEID lookup yields Nothing is dropped without logging.
                If IsNothing(newScanItem("DEVICEID")) Then
                    Exit Sub
                End If
                Dim newDevice As New Device
                Dim DeviceId As String = CStr(newScanItem("DEVICEID").Value)
                Dim tz As TimeZone = TimeZone.CurrentTimeZone
                Dim timeOffset As String = ""
                ' The scan time is the text of the SCANTIME entry, and the local UTC offset is
                ' appended below in the same compact form as Created.
                newDevice.Scantime = newScanItem("SCANTIME").ToString
                'remove the scantime metric from the metric collection and use the device.scantime node instead
                'Newtonsoft json is throwing StackOverflow errors when serializing devices.data.scantime
                newScanItem.Remove("SCANTIME")
                timeOffset = tz.GetUtcOffset(Now).ToString
                newDevice.Scantime &= timeOffset.Substring(0, timeOffset.LastIndexOf(":")).Replace(":", "")
                newDevice.DeviceID = DeviceId
                ' DEVICEID is removed only after its value was copied out, so the id lives only in
                ' Device.DeviceID and is not written again as an item.
                newScanItem.Remove("DEVICEID")
                newDevice.Data = newScanItem
                Me.Devices.Add(newDevice)
            Catch ex As Exception
                ' Any failure, including a missing SCANTIME entry, is logged and the device is not
                ' added. Entries already removed before the failure stay removed from the caller's
                ' collection.
                Log.Error("There was an error adding a scan item.", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the whole object graph to an in-memory string. Unlike Deserialize, it lets
        ''' serializer exceptions reach the caller.
        ''' </summary>
        Public Function Serialize() As String
            Dim reqSerializer As XmlSerializer = New XmlSerializer(GetType(ScanData))
            Dim sw As New StringWriter
            reqSerializer.Serialize(sw, Me)
            sw.Close()
            Return sw.ToString
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing when the text cannot be parsed, so callers must
        ''' check the result; on failure the full input text is logged.
        ''' </summary>
        Public Shared Function Deserialize(ByVal serializedData As String) As ScanData
            Dim retval As ScanData = Nothing
            Dim reader As XmlReader = Nothing
            Try
                Dim serializer As New XmlSerializer(GetType(ScanData))
                Dim settings As New XmlReaderSettings()
                ' Turning off character checking lets text holding characters outside the XML
                ' character range be read instead of rejected.
                settings.CheckCharacters = False
                reader = XmlReader.Create(New StringReader(serializedData), settings)
                retval = CType(serializer.Deserialize(reader), ScanData)
            Catch ex As Exception
                Log.Error(String.Format("There was an error deserializing data: {0}", serializedData), ex)
            Finally
                If Not (reader Is Nothing) Then reader.Close()
            End Try

            Return retval
        End Function

    End Class

    ''' <summary>
    ''' One scanned device: the id and scan time that AddScanItem lifted out, plus the remaining
    ''' metrics. Data starts empty so that CompareTo can query it on any instance.
    ''' </summary>
    <Serializable()> Public Class Device
        Implements IComparable
        Public Scantime As String
        Public DeviceID As String
        Public Data As DeviceMetricCollection

        Public Sub New()
            Data = New DeviceMetricCollection
        End Sub

        ''' <summary>
        ''' Devices with a Nothing DeviceID sort first, then shorter ids come before longer ones,
        ''' then equal-length ids go by string comparison. Ties fall back to the
        ''' DEVICEINFO_IPADDRESS metric text. obj must be Nothing, which is treated as an empty
        ''' Device, or a Device.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Dim result As Integer
            Dim metricName As String = "DEVICEINFO_IPADDRESS"
            Dim that As Device = If(obj Is Nothing, New Device(), TryCast(obj, Device))

            'In order to do complex sorting of a natural char/time order on the DeviceId we need to grab the IPAddress metric
            'since that's what we'll want to sort on.  So it's just for sorting here we will pull out the IPAddress to compare...otherwise DeviceID is all we have is order info to compare on
            Dim IPAddressThat As String = CStr(If(that.Data.ContainsKey(metricName) AndAlso Not that.Data.Item(metricName).Value Is Nothing, that.Data.Item(metricName).Value, ""))
            ' A missing address metric, or one whose value is Nothing, counts as empty text, which
            ' sorts before any address.
            Dim IPAddressThis As String = CStr(If(Me.Data.ContainsKey(metricName) AndAlso Not Me.Data.Item(metricName).Value Is Nothing, Me.Data.Item(metricName).Value, ""))

            Dim comparison As Integer
            If (Me.DeviceID Is Nothing) Then
                If (that.DeviceID Is Nothing) Then
                    result = IPAddressThis.CompareTo(IPAddressThat)
                Else
                    result = -1
                End If
            ElseIf (that.DeviceID Is Nothing) Then
                result = 1

            Else
                ' Comparing lengths first makes numeric ids sort by value: 9 against 10 is 1
                ' character against 2, so 9 comes first, where a plain string compare would put 10
                ' first.
                comparison = Me.DeviceID.Length.CompareTo(that.DeviceID.Length)
                If comparison <> 0 Then
                    result = comparison
                Else
                    comparison = Me.DeviceID.CompareTo(that.DeviceID)
                    If comparison = 0 Then
                        'If the device ids are equal then use the IPAddress to sort.
                        result = IPAddressThis.CompareTo(IPAddressThat)
                    Else
                        result = comparison
                    End If
                End If
            End If

            Return result
        End Function
    End Class

    ''' <summary>
    ''' One printer alert attached to a device. Each field matches, by exact name, a child element
    ''' that WriteXml emits and ReadXml maps back. The brackets escape the Visual Basic Error
    ''' keyword.
    ''' </summary>
    <Serializable()> Public Class [error]
        'Needed for serialization

        Public prtAlertSeverityLevel As String
        Public prtAlertDescription As String
        Public prtAlertCode As String
        Public prtAlertLocation As Nullable(Of Integer)
        Public prtAlertGroup As Nullable(Of Integer)
        Public prtAlertGroupIndex As Nullable(Of Integer)
        Public Source As String
    End Class

    ''' <summary>
    ''' Plain name and value pair, used here only as input to the list constructor of
    ''' DeviceMetricCollection.
    ''' </summary>
    <Serializable()> Public Class DeviceMetric
        Public Name As String
        Public Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Maps metric names to DeviceMetric2 values for one device. It also keeps a separate list of
    ''' alert errors and the valueState of the errors element.
    ''' </summary>
    <Serializable()> Public Class DeviceMetricCollection
        Inherits SerializableDictionary(Of String, DeviceMetric2)
        Implements IEquatable(Of DeviceMetricCollection)
        'A list of errors that a device can have
        Public errors As New List(Of [error])
        Public ValueState As Integer
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal list As IList(Of DeviceMetric))
            MyBase.New()
            ' Every metric from the list gets state 0, the indeterminate default, whatever its
            ' value.
            Dim state As ValueStateTypes.[Enum] = 0 'default to indeterminate
            For Each metric As DeviceMetric In list
                Me.Add(metric.Name, DeviceMetric2.Create(state, metric.Value))
            Next
        End Sub

        Public Sub New(ByVal dictionary As IDictionary(Of String, DeviceMetric2))
            MyBase.New(CType(dictionary, IDictionary(Of String, DeviceMetric2)))
        End Sub

        ''' <summary>
        ''' Two collections are equal when they hold the same keys and the Values of matching
        ''' entries compare equal under &lt;&gt;. The errors list and ValueState are not compared.
        ''' other must not be Nothing, because its Count is read first.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As DeviceMetricCollection) As Boolean Implements System.IEquatable(Of DeviceMetricCollection).Equals
            If Me.Count <> other.Count Then
                Return False
            Else
                For Each item As KeyValuePair(Of String, DeviceMetric2) In Me
                    If other.ContainsKey(item.Key) Then
                        If item.Value.Value <> other.Item(item.Key).Value Then Return False
                    Else
                        Return False
                    End If
                Next
                Return True
            End If
        End Function

        ''' <summary>
        ''' Both operators forward to Equals on the left operand, so the left side must not be
        ''' Nothing.
        ''' </summary>
        Public Shared Operator =(ByVal item1 As DeviceMetricCollection, ByVal item2 As DeviceMetricCollection) As Boolean
            Return item1.Equals(item2)
        End Operator

        Public Shared Operator <>(ByVal item1 As DeviceMetricCollection, ByVal item2 As DeviceMetricCollection) As Boolean
            Return Not item1.Equals(item2)
        End Operator


        ''' <summary>
        ''' Reads the element that WriteXml writes. Item children become dictionary entries, and
        ''' every errors child, whether it came from an ErrorList entry or from the errors list,
        ''' goes into the errors list.
        ''' </summary>
        Public Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
            Try
                If Not reader.IsEmptyElement Then
                    Using subReader = reader.ReadSubtree
                        Dim elementReader = subReader
                        'Move the reader to the value element
                        elementReader.ReadToFollowing("Data")
                        'Loop through the elements for this device
                        Dim readerAdvanced As Boolean = False
                        ' readerAdvanced skips the next Read when reading the previous item
                        ' already moved the reader to the following node. Without it, of two
                        ' adjacent item elements the second would be lost.
                        While readerAdvanced OrElse elementReader.Read()
                            readerAdvanced = False
                            If elementReader.NodeType = XmlNodeType.Element Then
                                If elementReader.Name = "errors" Then
                                    ' When two errors elements were written, the last one read
                                    ' sets ValueState.
                                    ValueState = CInt(elementReader.GetAttribute("valueState"))
                                    Dim errorsDoc As New XmlDocument
                                    ' Loading a nested subtree consumes the whole errors element
                                    ' and leaves the reader on its end tag, so the next Read moves
                                    ' to the following sibling.
                                    errorsDoc.Load(subReader.ReadSubtree)
                                    'Now the errorsDoc is loaded with all error items
                                    If errorsDoc.FirstChild IsNot Nothing Then
                                        Dim errorsRoot As XmlNode = errorsDoc.FirstChild
                                        Dim hasErrorNodes = errorsRoot.ChildNodes IsNot Nothing AndAlso errorsRoot.ChildNodes.Count > 0

                                        If hasErrorNodes Then
                                            For Each errorNode As XmlNode In errorsRoot.ChildNodes
                                                If errorNode.HasChildNodes Then
                                                    Dim eDictionary = New Dictionary(Of String, String)

                                                    ' Each child of an error becomes a name-to-text
                                                    ' pair. Two children with the same name make
                                                    ' Dictionary.Add throw, which aborts the whole read.
                                                    For Each eNode As XmlNode In errorNode.ChildNodes
                                                        'Query the node for a name and value and add to the metric collection
                                                        eDictionary.Add(eNode.Name, eNode.InnerText)
                                                    Next

                                                    'Check whether the dictionary has any alert codes, if so create a new device error 
                                                    Dim hasAlertedErrors = False
                                                    ' An error with no child whose name starts with
                                                    ' prtAlert is dropped, even when it has a Source.
                                                    ' This also drops error entries written from an
                                                    ' ErrorList whose keys use other names.
                                                    For Each pair In eDictionary
                                                        If pair.Key.StartsWith("prtAlert") Then
                                                            hasAlertedErrors = True
                                                            Exit For
                                                        End If
                                                    Next

                                                    If hasAlertedErrors Then
                                                        Dim deviceError As New [error]
                                                        For Each pair In eDictionary
                                                            ' Unrecognized keys are ignored. The location and
                                                            ' group fields go through GetInteger, so empty or
                                                            ' non-numeric text leaves them Nothing.
                                                            Select Case pair.Key
                                                                Case "prtAlertSeverityLevel"
                                                                    deviceError.prtAlertSeverityLevel = pair.Value
                                                                Case "prtAlertDescription"
                                                                    deviceError.prtAlertDescription = pair.Value
                                                                Case "prtAlertCode"
                                                                    deviceError.prtAlertCode = pair.Value
                                                                Case "prtAlertLocation"
                                                                    deviceError.prtAlertLocation = GetInteger(pair.Value)
                                                                Case "prtAlertGroup"
                                                                    deviceError.prtAlertGroup = GetInteger(pair.Value)
                                                                Case "prtAlertGroupIndex"
                                                                    deviceError.prtAlertGroupIndex = GetInteger(pair.Value)
                                                                Case "Source" ' Temporary until SNMP library is fixed....
                                                                    deviceError.Source = pair.Value
                                                            End Select
                                                        Next
                                                        'Then add it to the errors list
                                                        Me.errors.Add(deviceError)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                Else
                                    'Query the node for a name and value and add to the metric collection
                                    Dim name As String = elementReader.GetAttribute("name")
                                    Dim valueStateText As String = elementReader.GetAttribute("valueState")
                                    Dim value As String = elementReader.ReadElementContentAsString()
                                    ' The reader is already on the node after this item.
                                    readerAdvanced = True
                                    Dim state As ValueStateTypes.[Enum] = 0 'default to indeterminate
                                    If Not String.IsNullOrEmpty(valueStateText) Then
                                        Dim testState As Integer = 0
                                        ' A non-numeric valueState, or a number not defined in
                                        ' ValueStateTypes.[Enum], keeps the default 0.
                                        ' Integer.Parse only runs after TryParse has succeeded on
                                        ' the same text.
                                        If Int32.TryParse(valueStateText, testState) AndAlso _
                                        [Enum].IsDefined(GetType(ValueStateTypes.[Enum]), Integer.Parse(valueStateText)) Then
                                            state = CType([Enum].Parse(GetType(ValueStateTypes.[Enum]), valueStateText), ValueStateTypes.[Enum])
                                        End If
                                    End If
                                    ' The value is stored as the raw element text, so a non-string
                                    ' value that WriteXml converted with CStr comes back as a
                                    ' string.
                                    Me.Add(name, DeviceMetric2.Create(state, value))
                                End If
                            End If
                        End While
                        elementReader = Nothing
                    End Using
                    'The below is not strictly necessary but any time 
                    'ReadXml is called be sure to repsect it's contract
                    'And clean up the reader as you're supposed to.
                End If
                ' The subtree reader leaves the outer reader on Data's end tag, and an empty Data
                ' has none; either is consumed so the serializer goes on at the next sibling.
                If reader.IsEmptyElement Then reader.Read() Else reader.ReadEndElement()
            Catch ex As Exception
                ' Exceptions go on to the caller, so a malformed element makes the enclosing
                ' Deserialize log and return Nothing.
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Turns element text into a nullable integer: Nothing or empty text gives Nothing, 12
        ''' gives 12, and 12a or a number beyond the Int32 range gives Nothing.
        ''' </summary>
        Private Function GetInteger(ByVal value As String) As Nullable(Of Integer)
            If String.IsNullOrEmpty(value) Then Return Nothing
            Dim intValue As Integer = Nothing
            If Int32.TryParse(value, intValue) Then
                Return New Nullable(Of Integer)(intValue)
            Else
                Return Nothing
            End If
        End Function

        Public Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
            With writer
                For Each item As KeyValuePair(Of String, DeviceMetric2) In Me
                    ' The type check matches only ErrorList itself, not subclasses. On reading,
                    ' the valueState written here goes into the collection's ValueState, not into
                    ' a dictionary entry.
                    If item.Value.GetType().Equals(GetType(ErrorList)) Then
                        .WriteStartElement("errors")
                        .WriteAttributeString("valueState", CStr(item.Value.ValueState)) 'valueState is a value type...Writing it as string and I choose to ignore any exceptions here.

                        'eDictionary is likely to be an IEnumerable so I use late binding for the collection
                        Dim eDictionary = item.Value.Value

                        ' The value is walked with late binding. Each error must be enumerable,
                        ' and each of its items must expose Key and Value; the Key becomes an
                        ' element name, so keys must be valid XML names.
                        For Each e As Object In CType(eDictionary, IEnumerable)
                            .WriteStartElement("error")
                            For Each eItem As Object In CType(e, IEnumerable)
                                .WriteStartElement(eItem.Key)
                                .WriteString(eItem.Value)
                                .WriteEndElement()
                            Next
                            .WriteEndElement() 'error
                        Next
                        .WriteEndElement() 'errors
                    Else
                        .WriteStartElement("item")
                        .WriteAttributeString("name", item.Key)
                        .WriteAttributeString("valueState", CStr(item.Value.ValueState)) 'valueState is a value type...Writing it as string and I choose to ignore any exceptions here.
                        .WriteString(CStr(item.Value.Value))
                        .WriteEndElement()
                    End If
                Next

                'Serialize the errors
                If Not errors Is Nothing AndAlso errors.Count > 0 Then
                    ' Written only when the list has entries. The element reuses the name errors,
                    ' so ReadXml parses it the same way as an ErrorList entry.
                    .WriteStartElement("errors")
                    .WriteAttributeString("valueState", CStr(ValueState))
                    For Each devicError As [error] In errors
                        .WriteStartElement("error")
                        .WriteStartElement("prtAlertSeverityLevel")
                        .WriteString(devicError.prtAlertSeverityLevel)
                        .WriteEndElement()
                        .WriteStartElement("prtAlertDescription")
                        .WriteString(devicError.prtAlertDescription)
                        .WriteEndElement()
                        .WriteStartElement("prtAlertCode")
                        .WriteString(devicError.prtAlertCode)
                        .WriteEndElement()
                        ' All seven children are always written. A nullable field without a value
                        ' gives an empty element, which ReadXml turns back into Nothing through
                        ' GetInteger.
                        .WriteStartElement("prtAlertLocation")
                        If devicError.prtAlertLocation.HasValue Then
                            .WriteString(CStr(devicError.prtAlertLocation.Value))
                        End If
                        .WriteEndElement()
                        .WriteStartElement("prtAlertGroup")
                        If devicError.prtAlertGroup.HasValue Then
                            .WriteString(CStr(devicError.prtAlertGroup.Value))
                        End If
                        .WriteEndElement()
                        .WriteStartElement("prtAlertGroupIndex")
                        If devicError.prtAlertGroupIndex.HasValue Then
                            .WriteString(CStr(devicError.prtAlertGroupIndex.Value))
                        End If
                        .WriteEndElement()
                        .WriteStartElement("Source")
                        .WriteString(devicError.Source)
                        .WriteEndElement()
                        .WriteEndElement()
                    Next
                    .WriteEndElement()
                End If
            End With
        End Sub
    End Class

End Namespace
