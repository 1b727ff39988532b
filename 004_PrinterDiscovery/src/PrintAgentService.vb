Imports System.IO
Imports System.ServiceProcess
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports DalmeBex.DCA.ScanEngine.Local
Imports DalmeBex.Common

Partial Public Class PrintAgentService
    Inherits ServiceBase

#Region "Private Variables"
    ''' <summary>
    ''' Passed as the first argument of each LocalTransmission that HandleRequest builds for a
    ''' reply.
    ''' </summary>
    Private _agentId As String        'Holds the local agent id
    ''' <summary>
    ''' Directory scanned by FindLogForDate; if it does not exist, log requests get an empty
    ''' AgentLogInformation back.
    ''' </summary>
    Private _logDirectory As String        'Holds the Log path
    ''' <summary>
    ''' Rebuilt by LoadConfiguration, written to disk by SaveConfiguration and returned to clients
    ''' in configuration replies.
    ''' </summary>
    Private _configuration As LocalTransmission.AgentConfiguration 'Holds a list of configured printers
    ''' <summary>
    ''' Shared, so every instance writes to the same logger; every method here uses it for info,
    ''' debug and error entries.
    ''' </summary>
    Private Shared _logger As AgentLogger
#End Region

#Region "Agent Configuration"

    ''' <summary>
    ''' Loads the saved configuration, then reconciles it with the printers found now: entries for
    ''' printers no longer present are dropped, duplicates collapse, newly found printers get
    ''' default details, and every entry is given the ReadString(1613) key before saving. Any
    ''' exception is logged and leaves _configuration at whatever stage it had reached.
    ''' </summary>
    Private Sub LoadConfiguration()

        Try

            Dim xs As New XmlSerializer(GetType(LocalTransmission.AgentConfiguration))
            ' Starting from an empty configuration means a missing file still leaves a usable
            ' object for the filtering below.
            _configuration = New LocalTransmission.AgentConfiguration

            If File.Exists(StringTable.ReadString(1592)) Then
                Using fs As New FileStream(StringTable.ReadString(1592), FileMode.Open)
                    Try
                        ' Deserialization errors are swallowed, so an empty or malformed file,
                        ' such as one just created by the Else branch, gives an empty
                        ' configuration instead of aborting the load.
                        _configuration = DirectCast(xs.Deserialize(fs), LocalTransmission.AgentConfiguration)
                    Catch
                        _configuration = New LocalTransmission.AgentConfiguration
                    End Try
                End Using
            Else
                ' Creates an empty file so the path exists for later loads and for
                ' SaveConfiguration; Close releases the handle at once.
                File.Create(StringTable.ReadString(1592)).Close()
            End If

            ' If GetPrinterInfo returns Nothing, FilterConfigurations returns an empty
            ' configuration and the Else branch below deletes the file.
            Dim currentPrinterList As List(Of PrinterModels.PrinterInfo) = GetPrinterInfo()
            _configuration = FilterConfigurations(_configuration, currentPrinterList)
            Dim defaultDetails As SerializableDictionary(Of String, String) = GetDefaultDetails()
            ' Duplicates are judged by AgentConfiguration.Contains; the first occurrence of each
            ' entry is kept and the original order is preserved.
            Dim uniqueConfiguration As New LocalTransmission.AgentConfiguration
            For Each printerConfig As LocalTransmission.AgentConfiguration.Configuration In _configuration
                If Not uniqueConfiguration.Contains(printerConfig) Then
                    uniqueConfiguration.Add(printerConfig)
                End If
            Next
            _configuration = uniqueConfiguration
            If Not currentPrinterList Is Nothing AndAlso currentPrinterList.Count > 0 Then
                For Each printerDetails As PrinterModels.PrinterInfo In currentPrinterList
                    ' The probe entry is built from the live printer's name, manufacturer, driver
                    ' and port; only when no matching entry exists does it get the defaults and
                    ' join the list, so existing entries keep their saved details.
                    Dim newPrinterConfig As New LocalTransmission.AgentConfiguration.Configuration(printerDetails.Name, printerDetails.Manufacturer, printerDetails.PrintDriver, printerDetails.Port, Nothing)
                    If Not _configuration.Contains(newPrinterConfig) Then
                        newPrinterConfig.ConfigurationDetails = New SerializableDictionary(Of String, String)(defaultDetails)
                        _configuration.Add(newPrinterConfig)
                    End If
                Next

                ' A second pass adds the ReadString(1613) key, set to True, to any entry that
                ' lacks it, including entries loaded from the file; the rebuilt collection then
                ' replaces _configuration.
                Dim newAgentConfiguration As New LocalTransmission.AgentConfiguration
                For Each agentConfig As LocalTransmission.AgentConfiguration.Configuration In _configuration
                    If Not agentConfig.ConfigurationDetails.ContainsKey(StringTable.ReadString(1613)) Then
                        agentConfig.ConfigurationDetails.Add(StringTable.ReadString(1613), True)
                    End If

                    newAgentConfiguration.Add(agentConfig)
                Next

                _configuration = newAgentConfiguration

                'Save agent configuration
                SaveConfiguration()

            Else
                ' With no local printers, the file is removed instead of saved; by this point
                ' _configuration is empty, because filtering against an empty or missing list
                ' keeps nothing.
                File.Delete(StringTable.ReadString(1592))
            End If
        Catch ex As Exception
            _logger.Error(StringTable.ReadString(1638), ex)
        End Try

    End Sub

    'Saves the agent configuration file
    Private Sub SaveConfiguration()
        ' An empty or Nothing configuration leaves the file untouched, so whatever it already
        ' held, or the empty file just created, stays on disk.
        Dim xs As New XmlSerializer(GetType(LocalTransmission.AgentConfiguration))

        If Not File.Exists(StringTable.ReadString(1592)) Then
            File.Create(StringTable.ReadString(1592)).Close()
        End If

        If Not _configuration Is Nothing Then
            If _configuration.Count > 0 Then
                ' FileMode.Create truncates an existing file, so a shorter configuration leaves no
                ' trailing bytes from the previous one.
                Using fs As New FileStream(StringTable.ReadString(1592), FileMode.Create)
                    xs.Serialize(fs, _configuration)
                End Using
            End If
        End If
    End Sub


    'Reconciles the config file printers against the local printers to keep the config file tidy
    Private Function FilterConfigurations(ByVal agentConfiguration As LocalTransmission.AgentConfiguration, _
                                          ByVal printerList As List(Of PrinterModels.PrinterInfo)) As LocalTransmission.AgentConfiguration
        ' Returns the entries of agentConfiguration whose PrinterInfo equivalent appears in
        ' printerList, in their original order. Either argument being Nothing, or any exception
        ' during the pass, yields a new empty configuration rather than the input.
        Try
            If Not agentConfiguration Is Nothing Then
                If Not printerList Is Nothing Then
                    Dim reconciledAgentConfig As New LocalTransmission.AgentConfiguration

                    'Creates a new agent configuration and ensures that all corresponding config printers exist in the local printer list
                    For Each printerConfig As LocalTransmission.AgentConfiguration.Configuration In agentConfiguration
                        ' Matching converts each entry with ConfigurationToPrinterInfo and uses
                        ' List.Contains, so the result depends on how PrinterInfo instances
                        ' compare as equal.
                        Dim printerInfoEquivalent As PrinterModels.PrinterInfo = ConfigurationToPrinterInfo(printerConfig)
                        If printerList.Contains(printerInfoEquivalent) Then
                            reconciledAgentConfig.Add(printerConfig)
                        End If
                    Next

                    Return reconciledAgentConfig
                End If
            End If
        Catch
            'Ignore
        End Try

        Return New LocalTransmission.AgentConfiguration
    End Function

    'Gets the default printer options
    Private Function GetDefaultDetails() As SerializableDictionary(Of String, String)
        ' A Static local in an instance method lives once per instance and is filled with two True
        ' entries on the first call; the count check stops later calls from adding the same keys
        ' again, which Add would reject.
        Static _defaultDetails As New SerializableDictionary(Of String, String)
        If _defaultDetails Is Nothing OrElse _defaultDetails.Count <= 0 Then
            With _defaultDetails
                .Add(StringTable.ReadString(1725), True)
                .Add(StringTable.ReadString(1613), True)
            End With
        End If
        ' A new dictionary is returned on each call, so the cached instance itself is never handed
        ' to callers.
        Return New SerializableDictionary(Of String, String)(_defaultDetails)
    End Function

#End Region

#Region "UDM TCP/IP Connection Methods"

    'Handles all commands parsed from the network helper object
    Private Sub HandleRequest(ByVal context As Networking.RequestContext)
        ' Each request is decoded into one reply, and the method always ends by calling
        ' SendResponse with the context buffer replaced. Content between the ReadString(1809) and
        ' ReadString(1836) markers is handled as an XML transmission; any other content is handled
        ' as a '#'-separated command list.
        Dim LOG_CATEGORY As String = StringTable.ReadString(1748)

        ' Code page 1252 is a single-byte encoding, so each request byte becomes one character and
        ' the reply is encoded the same way.
        Dim textEncoding As Encoding = Encoding.GetEncoding(1252)
        Dim content As String = textEncoding.GetString(context.Buffer.ToArray)

        Dim writeContent As String = String.Empty

        Try
            If Not String.IsNullOrEmpty(content) Then
                'Tests created for backwards compatibility
                If content.StartsWith(StringTable.ReadString(1809)) Then
                    ' Content that has the start marker but lacks the end marker gets an empty
                    ' reply.
                    If content.EndsWith(StringTable.ReadString(1836)) Then

                        'Create a new deserializer 
                        Dim xs As New XmlSerializer(GetType(LocalTransmission))
                        Dim incomingTransmission As LocalTransmission
                        Dim reader As New XmlTextReader(New StringReader(content))
                        ' Prohibiting DTDs and clearing the resolver stops the incoming XML from
                        ' declaring a DTD or loading outside resources during deserialization.
                        reader.DtdProcessing = DtdProcessing.Prohibit
                        reader.XmlResolver = Nothing
                        incomingTransmission = DirectCast(xs.Deserialize(reader), LocalTransmission)

                        ' A data request is answered in place: the same transmission goes back
                        ' with its object replaced by the results. A configuration push is
                        ' applied, then answered with a new transmission carrying the resulting
                        ' _configuration. Any other object type leaves writeContent empty.
                        If Not incomingTransmission.TransmissionObject Is Nothing Then

                            If TypeOf (incomingTransmission.TransmissionObject) Is LocalTransmission.DataRequests Then
                                _logger.Info(LOG_CATEGORY, New Object() {context.RemoteAddress, StringTable.ReadString(1877)})

                                incomingTransmission.TransmissionObject = ProcessDataRequests(DirectCast(incomingTransmission.TransmissionObject, LocalTransmission.DataRequests))
                                writeContent = SerializeTransmission(incomingTransmission)
                            ElseIf TypeOf (incomingTransmission.TransmissionObject) Is LocalTransmission.AgentConfiguration Then
                                _logger.Info(LOG_CATEGORY, New Object() {context.RemoteAddress, StringTable.ReadString(1886)})
                                ApplyConfiguration(DirectCast(incomingTransmission.TransmissionObject, LocalTransmission.AgentConfiguration))
                                Dim outgoingTransmission As New LocalTransmission(_agentId, New AgentIdentity().Version, _configuration)
                                writeContent = SerializeTransmission(outgoingTransmission)
                            End If
                        End If
                    Else
                        writeContent = String.Empty
                    End If

                Else
                    ' For example "#A#B#" splits into "", "A", "B", ""; Remove drops only the
                    ' first empty string, leaving "A", "B", "". Commands are found by Contains,
                    ' and the first match in this If/ElseIf chain wins.
                    Dim commandItems As List(Of String) = New List(Of String)(content.Split("#"c))
                    If Not commandItems Is Nothing Then
                        If commandItems.Count > 0 Then
                            commandItems.Remove("")
                            If commandItems.Contains(StringTable.ReadString(1927)) Then
                                _logger.Info(LOG_CATEGORY, New Object() {context.RemoteAddress, StringTable.ReadString(1952)})
                                ' If any item satisfies checkSecure, the secure cache key is used
                                ' and PCInfoString(True) builds the reply.
                                Dim isSecure As Boolean = commandItems.Exists(AddressOf checkSecure)
                                Dim detailsCacheKey As String
                                If isSecure Then
                                    detailsCacheKey = StringTable.ReadString(1559)
                                Else
                                    detailsCacheKey = StringTable.ReadString(1526)
                                End If

                                ' Secure and plain replies are cached under separate keys, so one
                                ' is never served for the other; an expired entry is rebuilt and
                                ' stored again, otherwise the cached text is reused.
                                If Cache.IsExpired(detailsCacheKey) Then
                                    writeContent = PCInfoString(isSecure)
                                    Cache.Store(detailsCacheKey, writeContent, True)
                                Else
                                    writeContent = Cache.Retrieve(detailsCacheKey)
                                End If
                            ElseIf commandItems.Contains(StringTable.ReadString(1965)) Then
                                _logger.Info(LOG_CATEGORY, New Object() {context.RemoteAddress, StringTable.ReadString(1996)})
                                UpdateLocalPrinters()
                            ElseIf commandItems.Contains(StringTable.ReadString(2015)) Then
                                OnStop()
                            ElseIf commandItems.Contains(StringTable.ReadString(2042)) Then
                                _logger.Info(LOG_CATEGORY, New Object() {context.RemoteAddress, StringTable.ReadString(2079)})
                                Dim localTransmissionObject As New LocalTransmission(_agentId, New AgentIdentity().Version, _configuration)
                                writeContent = SerializeTransmission(localTransmissionObject)
                            ElseIf commandItems.Contains(StringTable.ReadString(2126)) Then
                                ' The date is read from the second remaining item; a missing or
                                ' unparsable date gives an empty reply.
                                If commandItems.Count > 1 Then
                                    Dim logDate As String = commandItems(1)
                                    Dim checkDate As DateTime = DateTime.MinValue
                                    If DateTime.TryParse(logDate, checkDate) Then
                                        _logger.Info(LOG_CATEGORY, New Object() {context.RemoteAddress, StringTable.ReadString(2151)})
                                        _logger.Debug(StringTable.ReadString(2178), New Object() {commandItems(1)})
                                        Dim parsedDate As DateTime = DateTime.Parse(commandItems(1))
                                        _logger.Debug(StringTable.ReadString(2249), New Object() {parsedDate.ToString})

                                        ' Returns an empty AgentLogInformation if no log matches,
                                        ' and that result is still wrapped and serialized.
                                        Dim transmissionInfo As LocalTransmission.AgentLogInformation = FindLogForDate(parsedDate)
                                        _logger.Debug(StringTable.ReadString(2421))
                                        Dim outgoingTransmission As New LocalTransmission(_agentId, New AgentIdentity().Version, transmissionInfo)
                                        _logger.Debug(StringTable.ReadString(2569))
                                        writeContent = SerializeTransmission(outgoingTransmission)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            End If


            'Encode resulting XML and send the response
            Dim responseBuf As Byte() = textEncoding.GetBytes(writeContent)
            ' An empty writeContent encodes to a zero-length array, so unmatched commands send an
            ' empty buffer.
            If Not responseBuf Is Nothing Then
                context.Buffer = New List(Of Byte)(responseBuf)
            Else
                context.Buffer = New List(Of Byte)
            End If


        Catch ex As Exception
            ' Any exception, including XML parse errors, replaces the buffer with an empty one,
            ' which is still sent below.
            _logger.Error(StringTable.ReadString(2618), ex)
            context.Buffer = New List(Of Byte)
        End Try

        ' This sits outside the Try, so a reply goes out on both the success and the error path.
        networkHelper.SendResponse(context)

    End Sub

    'Returns the log file created on the requested date
    Private Function FindLogForDate(ByVal logDate As DateTime) As LocalTransmission.AgentLogInformation
        ' Returns the first file from Directory.GetFiles whose extension ends with
        ' ReadString(3015) and whose creation date equals logDate's date. A missing directory or
        ' no match gives an empty object, and so does an exception raised before a match is found,
        ' which is logged.
        Dim newTransmission As LocalTransmission.AgentLogInformation

        'Set as an empty object
        newTransmission = New LocalTransmission.AgentLogInformation
        _logger.Debug(StringTable.ReadString(2685))

        'Confirm Log directory exists
        If Directory.Exists(_logDirectory) Then
            _logger.Debug(StringTable.ReadString(2776))
            Try
                'Get a list of matching files in the directory and loop until we find one with a matching create date and extension
                For Each targetFile As String In Directory.GetFiles(_logDirectory)
                    _logger.Debug(StringTable.ReadString(2908))

                    Dim logFileInfo As New FileInfo(targetFile)
                    If logFileInfo.Extension.EndsWith(StringTable.ReadString(3015)) Then
                        _logger.Debug(StringTable.ReadString(3022), New Object() {logFileInfo.FullName, logFileInfo.CreationTime.ToString})
                        'Check the create date
                        If logFileInfo.CreationTime.ToShortDateString.Equals(logDate.ToShortDateString) Then
                            'Read the log file into a string
                            _logger.Debug(StringTable.ReadString(3212))
                            Dim logData As String
                            Using sr As New StreamReader(logFileInfo.FullName)
                                logData = sr.ReadToEnd()
                                _logger.Debug(StringTable.ReadString(3293), New Object() {logData.Length})
                            End Using
                            ' Records the requested date, the current time, the file contents, the
                            ' file name and the file length in bytes; Exit For then stops at this
                            ' first match.
                            newTransmission = New LocalTransmission.AgentLogInformation(logDate, Now, logData, logFileInfo.Name, logFileInfo.Length)
                            _logger.Debug(StringTable.ReadString(3443))
                            Exit For
                        End If
                    End If
                Next
            Catch ex As Exception
                _logger.Error(StringTable.ReadString(3502), ex)
            End Try
        End If

        Return newTransmission
    End Function

    'Serializes the transmission into an XML string
    Private Function SerializeTransmission(ByVal transmission As LocalTransmission) As String
        ' Returns String.Empty when the payload object is Nothing or serialization throws;
        ' HandleRequest sends that as an empty reply.
        Try
            If Not transmission.TransmissionObject Is Nothing Then
                Dim xs As New XmlSerializer(GetType(LocalTransmission))
                Dim sw As New StringWriter()
                xs.Serialize(sw, transmission)
                Return sw.ToString
            End If
        Catch
            'Ignore
        End Try

        Return String.Empty
    End Function

#End Region

End Class
