Imports ScanAgent
Imports System.Xml.Serialization
Imports DalmeBex.Common
Imports DalmeBex.Common.Net


Namespace Global.DalmeBex.DCA.ScanEngine.Local
<XmlInclude(GetType(SerializableDictionary(Of ScanAgent.AgentScanner.PrinterInfo, SerializableDictionary(Of String, String))))>
<XmlInclude(GetType(LocalTransmission.AgentConfiguration))>
<XmlInclude(GetType(LocalTransmission.JalrovikBasedLocalInfo))>
<XmlInclude(GetType(LocalTransmission.AgentLocate))>
<XmlInclude(GetType(LocalTransmission.DataRequests))>
<XmlInclude(GetType(LocalTransmission.DataResponses))>
<XmlInclude(GetType(LocalTransmission.AgentLogInformation))>
Public Class LocalTransmission
#Region "Data"

#Region "General Local Device Information"
    Public Interface IPrinterDeviceInfo
        Property PrinterName As String
        Property Manufacturer As String
        Property DriverInfo As String
        Property PhysicalPort As String
        Property IEEE1284DeviceId As String
        Property ScanningEnabled As Boolean
    End Interface
    Public Class GeneralLocalInfo
        Implements IEquatable(Of IPrinterDeviceInfo), IPrinterDeviceInfo
        Private _driverInfo, _manufacturer As String
        Private _printerName, _physicalPort As String
        Private _IEEE1284DeviceId As String
        Private _scanningEnabled As Boolean = True

        Public Sub New(ByVal printerName As String, ByVal manufacturer As String, ByVal driverInfo As String, ByVal physicalPort As String)
            _printerName = printerName
            _manufacturer = manufacturer
            _driverInfo = driverInfo
            _physicalPort = physicalPort
            _IEEE1284DeviceId = ""
            _scanningEnabled = True
        End Sub

        Public Sub New(ByVal printerName As String, ByVal manufacturer As String, ByVal driverInfo As String, ByVal physicalPort As String, IEEE1284DeviceId As String, ByVal scanningEnabled As Boolean)
            _printerName = printerName
            _manufacturer = manufacturer
            _driverInfo = driverInfo
            _physicalPort = physicalPort
            _IEEE1284DeviceId = IEEE1284DeviceId
            _scanningEnabled = scanningEnabled
        End Sub

        Public Sub New()

        End Sub

        Public Property DriverInfo As String Implements IPrinterDeviceInfo.DriverInfo
            Get
                Return _driverInfo
            End Get
            Set(ByVal value As String)
                _driverInfo = value
            End Set
        End Property

        Public Property Manufacturer As String Implements IPrinterDeviceInfo.Manufacturer
            Get
                Return _manufacturer
            End Get
            Set(ByVal value As String)
                _manufacturer = value
            End Set
        End Property

        Public Property PrinterName As String Implements IPrinterDeviceInfo.PrinterName
            Get
                Return _printerName
            End Get
            Set(ByVal value As String)
                _printerName = value
            End Set
        End Property

        Public Property PhysicalPort As String Implements IPrinterDeviceInfo.PhysicalPort
            Get
                Return _physicalPort
            End Get
            Set(ByVal value As String)
                _physicalPort = value
            End Set
        End Property

        Public Property IEEE1284DeviceId As String Implements IPrinterDeviceInfo.IEEE1284DeviceId
            Get
                Return _IEEE1284DeviceId
            End Get
            Set(ByVal value As String)
                _IEEE1284DeviceId = value
            End Set
        End Property

        Public Property ScanningEnabled As Boolean Implements IPrinterDeviceInfo.ScanningEnabled
            Get
                Return _scanningEnabled
            End Get
            Set(ByVal value As Boolean)
                _scanningEnabled = value
            End Set
        End Property

        Public Overloads Function Equals(ByVal other As IPrinterDeviceInfo) As Boolean Implements IEquatable(Of IPrinterDeviceInfo).Equals
            If other IsNot Nothing Then
                With other
                    Equals = DriverInfo = .DriverInfo _
                    AndAlso PrinterName = .PrinterName _
                    AndAlso Manufacturer = .Manufacturer _
                    AndAlso PhysicalPort = .PhysicalPort _
                    AndAlso IEEE1284DeviceId = .IEEE1284DeviceId
                End With
            End If
        End Function
    End Class
#End Region

#Region "Local Information Specific to Jalrovik printers"
    Public Class JalrovikBasedLocalInfo
        Inherits GeneralLocalInfo
        Implements IEquatable(Of JalrovikBasedLocalInfo)
        Private _jalrovikInitializationString As String
        Public Sub New(ByVal printerName As String, ByVal manufacturer As String, ByVal driverInfo As String, ByVal physicalPort As String, ByVal initializationString As String)
            MyBase.New(printerName, manufacturer, driverInfo, physicalPort)
            _jalrovikInitializationString = initializationString
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub

        Public Property InitializationString As String
            Get
                Return _jalrovikInitializationString
            End Get
            Set(ByVal value As String)
                _jalrovikInitializationString = value
            End Set
        End Property


        Public Overloads Function Equals(ByVal other As JalrovikBasedLocalInfo) As Boolean Implements IEquatable(Of JalrovikBasedLocalInfo).Equals
            If other IsNot Nothing Then
                Return Me.PrinterName.Equals(other.PrinterName) AndAlso Me.PhysicalPort.Equals(other.PhysicalPort)
            End If
            Return False
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (Me.PrinterName + Me.PhysicalPort).GetHashCode
        End Function

    End Class


#End Region

    <Serializable()>
    Public Class AgentHostInfo
        Implements System.Xml.Serialization.IXmlSerializable
        Public WindowsID As String
        Public SystemInfo As String
        Public AgentVersion As Version
        Public Sub New(ByVal LAVersion As Version, ByVal systemInfo As String)
            AgentVersion = LAVersion
            WindowsID = New ScanAgent.WindowsIdProvider().GetLocalMachineID
            Me.SystemInfo = systemInfo
        End Sub

        Public Sub New()

        End Sub
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
            With reader
                Try
                    If .IsStartElement Then
                        .ReadStartElement()
                    End If
                    Dim fields As New List(Of System.Reflection.FieldInfo)(GetType(AgentHostInfo).GetFields)
                    For Each field In fields
                        .ReadStartElement(field.Name)
                        If field.Name.Equals("AgentVersion") Then
                            Dim tempString As String = .ReadContentAsString
                            Try
                                If Not String.IsNullOrEmpty(tempString) Then
                                    AgentVersion = New Version(tempString)
                                Else
                                    AgentVersion = New Version("1.0.0.0")
                                End If
                            Catch ex As Exception
                                AgentVersion = New Version("1.0.0.0")
                            End Try
                        Else
                            field.SetValue(Me, .ReadContentAsObject)
                        End If
                        .ReadEndElement()
                    Next
                    .ReadEndElement()
                Catch ex As Exception
                    AgentVersion = New Version("1.0.0.0")
                End Try

            End With
        End Sub

        Public Sub WriteXml(writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
            With writer
                Try
                    Dim fields As New List(Of System.Reflection.FieldInfo)(GetType(AgentHostInfo).GetFields)
                    For Each field In fields
                        .WriteStartElement(field.Name)
                        If field.Name.Equals("AgentVersion") Then
                            If AgentVersion IsNot Nothing Then .WriteString(AgentVersion.ToString)
                        Else
                            .WriteValue(If(field.GetValue(Me), String.Empty))
                        End If

                        .WriteFullEndElement()
                    Next
                Catch ex As Exception

                End Try
            End With
        End Sub

    End Class

    Public Class AgentConfiguration
        Inherits List(Of Configuration)

        Public Overloads Property Item(ByVal config As Configuration) As Configuration
            Get
                If config IsNot Nothing AndAlso Me.Contains(config) Then
                    Return getItem(config)
                End If
                Return Nothing
            End Get
            Set(ByVal value As Configuration)
                setItem(value)
            End Set
        End Property
        Public Overrides Function GetHashCode() As Integer
            Dim hash As String = ""
            For Each config As Configuration In Me
                For Each item As KeyValuePair(Of String, String) In CType(config.ConfigurationDetails, Dictionary(Of String, String))
                    hash += item.Key + item.Value
                Next
            Next
            Return hash.GetHashCode
        End Function

        Public Overloads Function Contains(ByVal other As Configuration) As Boolean
            For Each config As Configuration In Me
                If other.PrinterName = config.PrinterName _
                AndAlso other.Manufacturer = config.Manufacturer _
                AndAlso other.DriverInfo = config.DriverInfo _
                AndAlso other.PhysicalPort = config.PhysicalPort Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function getItem(ByVal config As Configuration) As Configuration
            For Each item As Configuration In Me
                If config.PrinterName = item.PrinterName _
                AndAlso config.Manufacturer = item.Manufacturer _
                AndAlso config.DriverInfo = item.DriverInfo _
                AndAlso config.PhysicalPort = item.PhysicalPort Then
                    Return item
                End If
            Next
            Return Nothing
        End Function

        Public Overloads Property Item(ByVal index As Integer) As Configuration
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As Configuration)
                MyBase.Item(index) = value
            End Set
        End Property

        Private Sub setItem(ByVal config As Configuration)
            For Each item As Configuration In Me
                If config.PrinterName = item.PrinterName _
                AndAlso config.Manufacturer = item.Manufacturer _
                AndAlso config.DriverInfo = item.DriverInfo _
                AndAlso config.PhysicalPort = item.PhysicalPort Then
                    item.PrinterName = config.PrinterName
                    item.Manufacturer = config.Manufacturer
                    item.DriverInfo = config.DriverInfo
                    item.PhysicalPort = config.PhysicalPort
                    item.ConfigurationDetails = config.ConfigurationDetails
                End If
            Next
        End Sub

        Public Class Configuration
            Inherits GeneralLocalInfo
            Private _configurationDetails As SerializableDictionary(Of String, String)
            Public Sub New()

            End Sub
            Public Sub New(ByVal printerName As String, ByVal manufacturer As String, ByVal driverInfo As String, ByVal physicalPort As String, ByVal configurationOptions As Dictionary(Of String, String))
                MyBase.New(printerName, manufacturer, driverInfo, physicalPort)
                If configurationOptions IsNot Nothing Then
                    _configurationDetails = New SerializableDictionary(Of String, String)(configurationOptions)
                Else
                    _configurationDetails = New SerializableDictionary(Of String, String)
                End If

            End Sub
            Public Sub New(ByVal deviceInformation As GeneralLocalInfo, ByVal configurationOptions As Dictionary(Of String, String))
                Me.New(deviceInformation.PrinterName, deviceInformation.Manufacturer, deviceInformation.DriverInfo, deviceInformation.PhysicalPort, configurationOptions)

            End Sub

            Public Property ConfigurationDetails As SerializableDictionary(Of String, String)
                Get
                    Return _configurationDetails
                End Get
                Set(ByVal value As SerializableDictionary(Of String, String))
                    _configurationDetails = value
                End Set
            End Property


            Public Function GetConfigurableOptionNames() As List(Of String)
                Dim List As New List(Of String)

                Try
                    If _configurationDetails IsNot Nothing Then
                        For Each item As KeyValuePair(Of String, String) In _configurationDetails
                            List.Add(item.Key)
                        Next
                    End If
                Catch ex As Exception
                    List = New List(Of String)
                End Try
                Return List
            End Function


            Public Overrides Function GetHashCode() As Integer
                Dim hash As String = ""
                For Each item As KeyValuePair(Of String, String) In _configurationDetails
                    hash += item.Key + item.Value
                Next
                Return hash.GetHashCode
            End Function
        End Class
    End Class
    Public Class AgentLogInformation
        Implements IEquatable(Of AgentLogInformation)
        Public Property LogDate As Date
        Public Property TimeOfAccess As Date
        Public Property LogContentsBase64 As String
        Public Property FileName As String
        Public Property FileSize As Long
        Public Sub New()
        End Sub
        Public Sub New(ByVal logDate As Date, ByVal accessTime As Date, ByVal logContents As String, ByVal filename As String, ByVal filesize As Long)
            Try
                Me.LogDate = logDate
                LogContentsBase64 = String.Empty
                Me.TimeOfAccess = accessTime
                Me.FileName = filename
                Me.FileSize = filesize
                If Not String.IsNullOrEmpty(logContents) Then
                    LogContentsBase64 = Convert.ToBase64String(System.Text.Encoding.GetEncoding(1252).GetBytes(logContents))
                End If

            Catch ex As Exception

            End Try
        End Sub

        Public ReadOnly Property LogContents As String
            Get
                If Not String.IsNullOrEmpty(LogContentsBase64) Then
                    Return System.Text.Encoding.GetEncoding(1252).GetString(Convert.FromBase64String(LogContentsBase64))
                End If
                Return String.Empty
            End Get
        End Property

        Public Overloads Function Equals(other As AgentLogInformation) As Boolean Implements IEquatable(Of AgentLogInformation).Equals
            Return other IsNot Nothing AndAlso LogDate.ToShortDateString.Equals(other.LogDate.ToShortDateString)
        End Function
    End Class
    Public Class RequestResponse
        Implements System.Xml.Serialization.IXmlSerializable
        Public RequestID As Integer
        Public Protocol As LocalCommunicationProtocol
        Public RequestOrResponse As String
        Public Sub New()

        End Sub
        Public Sub New(ByVal id As Integer, ByVal communicationProtocol As LocalCommunicationProtocol, ByVal ResponseOrRequestString As String)
            RequestID = id
            Protocol = communicationProtocol
            RequestOrResponse = ResponseOrRequestString
        End Sub
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
            With reader
                Try
                    If .AttributeCount > 0 Then
                        RequestID = CInt(.GetAttribute("id"))
                        If [Enum].IsDefined(GetType(LocalCommunicationProtocol), .GetAttribute("protocol")) Then
                            Protocol = CType([Enum].Parse(GetType(LocalCommunicationProtocol), .GetAttribute("protocol")), LocalCommunicationProtocol)
                        End If
                        Dim b64 As String = .ReadElementContentAsString
                        RequestOrResponse = System.Text.Encoding.GetEncoding(1252).GetString(Convert.FromBase64String(b64))
                    End If
                Catch ex As Exception
                    RequestID = 0
                    RequestOrResponse = String.Empty
                End Try
            End With
        End Sub

        Public Sub WriteXml(writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
            With writer
                .WriteAttributeString("id", CStr(RequestID))
                .WriteAttributeString("protocol", Protocol.ToString)
                Dim b64 As String = Convert.ToBase64String(System.Text.Encoding.GetEncoding(1252).GetBytes(RequestOrResponse))
                .WriteString(b64)
            End With
        End Sub

    End Class
    Public Class AgentLocate
        Private _deviceInformation As List(Of GeneralLocalInfo)
        Private _locateSuccess As Boolean

        Public Sub New()

        End Sub
        Public Sub New(ByVal installedDevices As List(Of GeneralLocalInfo))
            _deviceInformation = New List(Of GeneralLocalInfo)(installedDevices)
        End Sub

        Public Property isLocated As Boolean
            Get
                Return _locateSuccess
            End Get
            Set(ByVal value As Boolean)
                _locateSuccess = value
            End Set
        End Property
        Public ReadOnly Property DeviceCount As Integer
            Get
                If _deviceInformation IsNot Nothing Then
                    Return _deviceInformation.Count
                End If
                Return 0
            End Get
        End Property

        Public Property DeviceInformation As List(Of GeneralLocalInfo)
            Get
                Return _deviceInformation
            End Get
            Set(ByVal value As List(Of GeneralLocalInfo))
                _deviceInformation = value
            End Set
        End Property


        Public Sub AddNewDeviceInformation(ByVal newDeviceInformation As GeneralLocalInfo)

            If _deviceInformation Is Nothing Then
                _deviceInformation = New List(Of GeneralLocalInfo)
            End If
            _deviceInformation.Add(newDeviceInformation)
        End Sub

        Public Sub AddNewDeviceInformation(ByVal printerName As String, ByVal printerManufacturer As String, ByVal deviceDriverInfo As String _
                                           , ByVal physicalPort As String, IEEE1284DeviceId As String, scanningEnabled As Boolean)
            Dim NewDeviceInfo As New GeneralLocalInfo(printerName, printerManufacturer, deviceDriverInfo, physicalPort, IEEE1284DeviceId, scanningEnabled)
            AddNewDeviceInformation(NewDeviceInfo)
        End Sub
    End Class

    Public Class DataResponses
        Private _specificResponses As List(Of DeviceSpecificResponse)

        Public Sub New()
            _specificResponses = New List(Of DeviceSpecificResponse)
        End Sub

        Public Class DeviceSpecificResponse
            Inherits GeneralLocalInfo
            Private _responses As List(Of RequestResponse)
            Private _deviceHandle As String
            Private _dataRetrieved As Boolean
            Private _deviceError As String

            Public Sub New()

            End Sub

            Public Sub New(ByVal printerName As String, ByVal manufacturer As String, ByVal driverInfo As String, ByVal deviceHandle As String, ByVal physicalPort As String, ByVal IEEE1284DeviceId As String, scanningEnabled As Boolean, ByVal responses As List(Of RequestResponse))
                MyBase.New(printerName, manufacturer, driverInfo, physicalPort, IEEE1284DeviceId, scanningEnabled)
                _deviceHandle = deviceHandle
                If responses IsNot Nothing Then
                    _responses = New List(Of RequestResponse)(responses)
                Else
                    _responses = New List(Of RequestResponse)
                End If
            End Sub

            Public Sub New(ByVal printerName As String, ByVal manufacturer As String, ByVal driverInfo As String, ByVal deviceHandle As String, ByVal physicalPort As String, ByVal IEEE1284DeviceId As String, ByVal scanningEnabled As Boolean)
                Me.New(printerName, manufacturer, driverInfo, deviceHandle, physicalPort, IEEE1284DeviceId, scanningEnabled, New List(Of RequestResponse))
            End Sub

            Public Property Responses As List(Of RequestResponse)
                Get
                    Return _responses
                End Get
                Set(ByVal value As List(Of RequestResponse))
                    _responses = value
                End Set
            End Property

            Public Property DeviceHandle As String
                Get
                    Return _deviceHandle
                End Get
                Set(ByVal value As String)
                    _deviceHandle = value
                End Set
            End Property

            Public Property DataRetrieved As Boolean
                Get
                    Try
                        _dataRetrieved = False
                        If _responses IsNot Nothing AndAlso _responses.Count > 0 Then
                            For Each resp In _responses
                                If Not String.IsNullOrEmpty(resp.RequestOrResponse) Then
                                    _dataRetrieved = True
                                    Exit For
                                End If
                            Next
                        End If
                    Catch ex As Exception

                    End Try
                    Return _dataRetrieved
                End Get
                Set(ByVal value As Boolean)
                    _dataRetrieved = value
                End Set
            End Property

            Public Property DeviceError As String
                Get
                    Return _deviceError
                End Get
                Set(ByVal value As String)
                    _deviceError = value
                End Set
            End Property
        End Class

        Public Property DeviceSpecificResponses As List(Of DeviceSpecificResponse)
            Get
                Return _specificResponses
            End Get
            Set(ByVal value As List(Of DeviceSpecificResponse))
                _specificResponses = value
            End Set
        End Property

        Public Sub AddResponse(ByVal response As DeviceSpecificResponse)
            If response IsNot Nothing Then
                If _specificResponses Is Nothing Then
                    _specificResponses = New List(Of DeviceSpecificResponse)
                End If
                _specificResponses.Add(response)
            End If
        End Sub
    End Class

    Public Class DataRequests

        Private _specificRequests As List(Of DeviceSpecificRequest)
        Private _timeout As Integer

        Public Sub New()
            _specificRequests = New List(Of DeviceSpecificRequest)
        End Sub

        Public Sub New(ByVal requests As List(Of DeviceSpecificRequest), ByVal timeout As Integer)
            _specificRequests = New List(Of DeviceSpecificRequest)
            _timeout = timeout
            If requests IsNot Nothing AndAlso requests.Count > 0 Then
                _specificRequests.AddRange(requests)
            End If
        End Sub


        Public Class DeviceSpecificRequest
            Inherits GeneralLocalInfo
            Private _requests As List(Of RequestResponse)

            Public Sub New()

            End Sub

            Public Sub New(ByVal printerName As String, ByVal manufacturer As String, ByVal driverInfo As String, ByVal physicalPort As String, ByVal IEEE1284DeviceId As String, ByVal scanningEnabled As Boolean, ByVal requests As List(Of RequestResponse))
                MyBase.New(printerName, manufacturer, driverInfo, physicalPort, IEEE1284DeviceId, scanningEnabled)
                If requests IsNot Nothing Then
                    _requests = New List(Of RequestResponse)(requests)
                Else
                    _requests = New List(Of RequestResponse)
                End If
            End Sub

            Public Sub New(ByVal deviceInformation As GeneralLocalInfo, ByVal requests As List(Of RequestResponse))
                Me.New(deviceInformation.PrinterName, deviceInformation.Manufacturer, deviceInformation.DriverInfo, deviceInformation.PhysicalPort, deviceInformation.IEEE1284DeviceId, deviceInformation.ScanningEnabled, requests)
            End Sub

            Public Property Requests As List(Of RequestResponse)
                Get
                    Return _requests
                End Get
                Set(ByVal value As List(Of RequestResponse))
                    _requests = value
                End Set
            End Property

        End Class

        Public Property DeviceSpecificRequests As List(Of DeviceSpecificRequest)
            Get
                Return _specificRequests
            End Get
            Set(ByVal value As List(Of DeviceSpecificRequest))
                _specificRequests = value
            End Set
        End Property

        Public Property Timeout As Integer
            Get
                Return _timeout
            End Get
            Set(ByVal value As Integer)
                _timeout = value
            End Set
        End Property
    End Class

    Public Enum LocalCommunicationProtocol
        Unknown = 0
        Legacy = 1
        PML = 2
        OKIResource = 3
        PJL = 4
        Registry = 5
        NPAP = 6
        Jalrovik = 7
        Konica = 8
        KonicaPjl = 9
        BrotherBasedKonica = 10
        DeviceBased = 11
        Brother = 12
        Samsung = 13
        SamsungMPS = 14

    End Enum

#Region "Transmission Specifc Data"

    Private _transmissionObject As Object
    Public Sub New()

    End Sub
    Public Sub New(ByVal transmissionObject As Object)
        _transmissionObject = transmissionObject
    End Sub

    Public Sub New(ByVal systemInfo As String, AgentVersion As Version, ByVal transmissionObject As Object)
        Me.New(transmissionObject)
        _agentHostInfo = New AgentHostInfo(AgentVersion, systemInfo)
    End Sub

    Public Sub New(ByVal systemInfo As String, ByVal agentVersion As Version)
        _agentHostInfo = New AgentHostInfo(agentVersion, systemInfo)
    End Sub

#End Region

#End Region

#Region "Properties"
    Private _agentHostInfo As AgentHostInfo
    Public Property TransmissionObject As Object
        Get
            Return _transmissionObject
        End Get
        Set(ByVal value As Object)
            _transmissionObject = value
        End Set
    End Property
    Public Property AgentHostInformation As AgentHostInfo
        Get
            Return _agentHostInfo
        End Get
        Set(ByVal value As AgentHostInfo)
            _agentHostInfo = value
        End Set
    End Property
#End Region

End Class
End Namespace
