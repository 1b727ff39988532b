''' <summary>
''' Queries a device through a ValueResolver and stores readable status text in the Cache dictionary
''' inherited from RecordParser. Every class here does all of its work in its constructor, so
''' building one runs the queries. Numeric codes become names through private enums, and an entry is
''' added only when a non-empty name or value results. DictionaryValueMerger pairs two tables from
''' the device by position, and IntegerStateReader maps a parsed integer to one of two texts.
''' ReportBuilder keeps the connection arguments and builds a fresh collector each time one of its
''' properties is read.
''' </summary>
Public Class StatusReport
    Inherits RecordParser

    ''' <summary>
    ''' Issues seven separate value queries, each with the same address, community name and timeout,
    ''' and then fills Cache in a fixed order. Keys and query paths both come from StringTable by
    ''' number.
    ''' </summary>
    Public Sub New(ByVal ipAddress As String, ByVal chkCommunityName As String, _
        ByVal timeout As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)

        '--Variables
        Dim sysStatus, thermMedStatus As Nullable(Of Integer)
        ' Holds text read directly from the device. It is cached as returned, with no enum lookup.
        Dim scStatusDesc As String
        ' Holds the code that decides the whole final block, including whether the ink text is
        ' cached.
        Dim mpStatus, slNewState As Nullable(Of Integer)
        Dim inkStatus As String
        Dim phStatus As Nullable(Of Integer)

        'Get sysStatus
        sysStatus = CInt(resolver.GetValue(ipAddress, StringTable.GetString(9139), _
            chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None))
        'Get thermMedStatus
        thermMedStatus = CInt(resolver.GetValue(ipAddress, StringTable.GetString(9196), _
            chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None))
        'Get scStatus
        scStatusDesc = resolver.GetValue(ipAddress, StringTable.GetString(9269), _
            chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None)
        'Get MpStatus
        mpStatus = CInt(resolver.GetValue(ipAddress, StringTable.GetString(9336), _
            chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None))
        'slNewState
        slNewState = CInt(resolver.GetValue(ipAddress, StringTable.GetString(9405), _
            chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None))
        'Get inkStatus
        inkStatus = resolver.GetValue(ipAddress, StringTable.GetString(9468), _
            chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None)
        'Get PhStatus
        phStatus = CInt(resolver.GetValue(ipAddress, StringTable.GetString(9531), _
            chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None))

        If sysStatus.HasValue Then
            ' Enum.GetName returns Nothing for a code the enum does not define, so a code such as
            ' 0 or 9 adds no entry. For example, 3 gives the name Running and 7 gives Down.
            Dim bcpSysStatusDesc As String = System.Enum.GetName(GetType(bcpSysStatus), sysStatus)
            If Not String.IsNullOrEmpty(bcpSysStatusDesc) Then
                Cache.Add( _
                         StringTable.GetString(9604), _
                         bcpSysStatusDesc)
            End If
        End If
        If phStatus.HasValue Then
            ' A print head code of 4 is cached as Hot, and 1 is cached as Unknown.
            Dim bcpPhStatusDesc As String = System.Enum.GetName(GetType(bcpPHStatus), phStatus)
            If Not String.IsNullOrEmpty(bcpPhStatusDesc) Then
                Cache.Add( _
                         StringTable.GetString(9629), _
                         bcpPhStatusDesc)
            End If
        End If
        If mpStatus.HasValue Then
            ' Codes 1 to 5 map to NoError through FinisherError. Any other code leaves Cache
            ' unchanged.
            Dim bcpMpStatusDesc As String = System.Enum.GetName(GetType(bcpMPStatus), mpStatus)
            If Not String.IsNullOrEmpty(bcpMpStatusDesc) Then
                Cache.Add( _
                         StringTable.GetString(9660), _
                         bcpMpStatusDesc)
            End If
        End If
        ' Media codes 2 to 5 describe media presence and level. Code 1 maps to Unknown.
        If thermMedStatus.HasValue Then
            Dim bcpThermMedStatusDesc As String = _
                System.Enum.GetName(GetType(bcpThermMedStatus), thermMedStatus)
            If Not String.IsNullOrEmpty(bcpThermMedStatusDesc) Then
                Cache.Add( _
                         StringTable.GetString(9691), _
                         bcpThermMedStatusDesc)
            End If
        End If
        ' The text is cached as returned by the resolver, with no translation.
        If Not String.IsNullOrEmpty(scStatusDesc) Then
            Cache.Add( _
                     StringTable.GetString(9728), _
                     scStatusDesc)
        End If
        ' Codes 1, 2 and 3 are cached as Off, Blink and On.
        If slNewState.HasValue Then
            Dim itcSlNewStateDesc As String = System.Enum.GetName(GetType(itcSlNewState), slNewState)
            If Not String.IsNullOrEmpty(itcSlNewStateDesc) Then
                Cache.Add( _
                         StringTable.GetString(9761), _
                         itcSlNewStateDesc)
            End If
            ' The ink text sits inside the slNewState branch, so it is cached only when slNewState
            ' has a value.
            If Not String.IsNullOrEmpty(inkStatus) Then
                Cache.Add( _
                         StringTable.GetString(9780), _
                         inkStatus)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Values start at 1, matching the device codes, so a code of 0 has no name here.
    ''' </summary>
    Private Enum itcSlNewState As Integer
        Off = 1
        Blink = 2
        [On] = 3
    End Enum

    Private Enum bcpPHStatus As Integer
        Unknown = 1
        Close = 2
        Open = 3
        Hot = 4
    End Enum

    Private Enum bcpMPStatus As Integer
        NoError = 1
        UnknownError = 2
        MediaError = 3
        MarkerError = 4
        FinisherError = 5
    End Enum

    Private Enum bcpSysStatus As Integer
        Unknown = 1
        Other = 2
        Running = 3
        Idle = 4
        Warning = 5
        Testing = 6
        Down = 7
        Setup = 8
    End Enum

    Private Enum bcpThermMedStatus As Integer
        Unknown = 1
        MediaPresent = 2
        MediaOut = 3
        MediaLow = 4
        MediaFault = 5
    End Enum

End Class

''' <summary>
''' Base for readers that fill Cache from the device. Its constructor is Protected, so only derived
''' classes such as CombinedValueReader can create it.
''' </summary>
Public Class ValueReaderBase
    Inherits RecordParser

    Protected Sub New(ByRef resolver As ValueResolver)
        MyBase.New(resolver)
    End Sub

    Public Class CombinedValueReader
        Inherits ValueReaderBase

        ''' <summary>
        ''' Reads two cartridge values and caches them together as one entry, or adds nothing at
        ''' all.
        ''' </summary>
        Public Sub New(ByVal ipAddress As String, ByVal chkCommunityName As String, _
            ByVal timeout As Integer, ByRef resolver As ValueResolver)
            MyBase.New(resolver)

            'Get status related to Cartridge
            Dim cartridgeDoor As String
            Dim cartridgeBottle As String
            ' Both reads use the same flags as the StatusReport queries.
            cartridgeDoor = resolver.GetValue(ipAddress, StringTable.GetString(123280), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None)
            cartridgeBottle = resolver.GetValue(ipAddress, StringTable.GetString(123335), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None)
            ' Both values must be non-empty. The cached text is the door value, then a separator
            ' text from StringTable, then the bottle value.
            If Not String.IsNullOrEmpty(cartridgeDoor) Then
                If Not String.IsNullOrEmpty(cartridgeBottle) Then
                    Cache.Add( _
                        StringTable.GetString(10062), _
                        cartridgeDoor & StringTable.GetString(96) & cartridgeBottle)
                End If
            End If
        End Sub

    End Class

End Class

''' <summary>
''' Processes HID items from the HID alerts tables.
''' </summary>
Public Class DictionaryValueMerger
    Inherits RecordParser

    Public Sub New(ByVal ipAddress As String, ByVal chkCommunityName As String, _
        ByVal timeout As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)

        ' Both tables are wrapped in StringMap, and only their value lists are used below.
        Dim hidItemAlerts As New StringMap(Of String, String)( _
            resolver.GetTable(ipAddress, StringTable.GetString(9811), chkCommunityName, timeout, False, False))
        Dim hidItemAlertOIDIndexes As New StringMap(Of String, String)( _
            resolver.GetTable(ipAddress, StringTable.GetString(9876), chkCommunityName, timeout, False, False))

        Dim hidItemAlertsList As List(Of String)
        Dim hidItemAlertOIDIndexesList As List(Of String)

        If hidItemAlerts IsNot Nothing Then
            ' An empty alerts table ends processing, with no entry added.
            If hidItemAlerts.Count > 0 AndAlso hidItemAlertOIDIndexes IsNot Nothing Then
                ' The two tables are paired by position, so differing counts mean the pairing
                ' cannot hold and nothing is cached.
                If hidItemAlertOIDIndexes.Count = hidItemAlerts.Count Then

                    hidItemAlertsList = _
                        hidItemAlerts.GetValueList()

                    hidItemAlertOIDIndexesList = _
                        hidItemAlertOIDIndexes.GetValueList()

                    ' Each alert value becomes a key whose value is the index at the same position
                    ' in the other list.
                    For Each hidItemOID As String In hidItemAlertsList

                        ' IndexOf finds the first match, so a repeated alert value reuses the
                        ' first position's index. The Add below would then meet an existing key,
                        ' which Dictionary rejects with an exception. CInt throws on an index text
                        ' that is not numeric.
                        Dim hidItemAlertOIDIndexValue As Nullable(Of Integer) = _
                            CInt(hidItemAlertOIDIndexesList(hidItemAlertsList.IndexOf(hidItemOID)))

                        ' An empty alert value is skipped, but its position still counts in the
                        ' pairing.
                        If Not String.IsNullOrEmpty(hidItemOID) Then
                            If hidItemAlertOIDIndexValue.HasValue Then
                                '--Adds to our dictionary items
                                Cache.Add(hidItemOID, _
                                    CStr(hidItemAlertOIDIndexValue.Value))
                            End If
                        End If
                    Next

                End If
            End If
        End If

    End Sub

End Class

Public Class IntegerStateReader
    Inherits RecordParser

    ''' <summary>
    ''' Reads one integer state and caches one of two fixed texts for it.
    ''' </summary>
    Public Sub New(ByVal ipAddress As String, ByVal chkCommunityName As String, _
        ByVal timeout As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)

        Dim state As Integer
        Dim stateDesc As String

        ' If parsing fails, TryParse sets state to 0, which matches neither case below.
        Integer.TryParse(resolver.GetValue(ipAddress, StringTable.GetString(9941), _
            chkCommunityName, timeout, False, False, False, False, ValueKinds.[Enum].None), state)

        stateDesc = ""
        ' State 1 and state 2 each pick their own text. Any other value leaves stateDesc empty, so
        ' Cache is not touched.
        Select Case state
            Case 1
                stateDesc = StringTable.GetString(10008)
            Case 2
                stateDesc = StringTable.GetString(10021)
        End Select

        If Not String.IsNullOrEmpty(stateDesc) Then
            Cache.Add(StringTable.GetString(10034), stateDesc)
        End If
    End Sub

End Class

''' <summary>
''' Holds the connection arguments so that the two property reads can query the device later, on
''' demand.
''' </summary>
Public Class ReportBuilder

    Private _ipAddress As String = ""
    Private _chkCommunityName As String = ""
    Private _timeout As Integer = 0
    Private _resolver As ValueResolver

    Public Sub New(ByVal ipAddress As String, ByVal chkCommunityName As String, _
        ByVal timeout As Integer, ByRef resolver As ValueResolver)
        _ipAddress = ipAddress
        _chkCommunityName = chkCommunityName
        _timeout = timeout
        _resolver = resolver
    End Sub

    ''' <summary>
    ''' Each read builds a new PrimaryValueCollector, which queries the device again and returns a
    ''' new dictionary. Callers that need the values twice should keep the result.
    ''' </summary>
    Public ReadOnly Property PrimaryValues() As Dictionary(Of String, String)
        Get
            Return New PrimaryValueCollector(_ipAddress, _chkCommunityName, _timeout, _resolver).Cache
        End Get
    End Property

    ''' <summary>
    ''' Each read runs two fresh queries, just like PrimaryValues.
    ''' </summary>
    Public ReadOnly Property SecondaryValues() As Dictionary(Of String, String)
        Get
            Return New SecondaryValueCollector(_ipAddress, _chkCommunityName, _timeout, _resolver).Cache
        End Get
    End Property

    'Only try to add if string has a value.
    Private Shared Sub AddValue(ByVal key As String, ByVal value As String, _
        ByRef values As Dictionary(Of String, String))
        ' An empty or Nothing value is dropped.
        If Not String.IsNullOrEmpty(value) Then
            ' A value equal to one particular StringTable text is treated as absent and is not
            ' stored.
            If value <> StringTable.GetString(10057) Then
                ' The first value stored for a key wins, and later ones are ignored instead of
                ' throwing.
                If Not values.ContainsKey(key) Then
                    values.Add(key, value)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs seven value queries, each added through AddValue, so empty, excluded and repeated-key
    ''' results are filtered out.
    ''' </summary>
    Private Class PrimaryValueCollector
        Inherits RecordParser

        ''' <summary>
        ''' The calls go in a fixed order. If two StringTable keys were equal, the earlier call
        ''' would keep its value.
        ''' </summary>
        Public Sub New(ByVal ipAddress As String, ByVal chkCommunityName As String, _
            ByVal timeout As Integer, ByRef resolver As ValueResolver)
            MyBase.New(resolver)

            AddValue(StringTable.GetString(169), _
                resolver.GetValue(ipAddress, StringTable.GetString(89898), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
            AddValue(StringTable.GetString(123390), _
                resolver.GetValue(ipAddress, StringTable.GetString(123421), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
            AddValue(StringTable.GetString(555), _
                resolver.GetValue(ipAddress, StringTable.GetString(123492), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
            AddValue(StringTable.GetString(123563), _
                resolver.GetValue(ipAddress, StringTable.GetString(123588), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
            AddValue(StringTable.GetString(10086), _
                resolver.GetValue(ipAddress, StringTable.GetString(123659), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
            AddValue(StringTable.GetString(123730), _
                resolver.GetValue(ipAddress, StringTable.GetString(123759), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
            AddValue(StringTable.GetString(123830), _
                resolver.GetValue(ipAddress, StringTable.GetString(123853), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
        End Sub

    End Class

    ''' <summary>
    ''' Same pattern as PrimaryValueCollector, with two queries whose results go into a separate
    ''' dictionary.
    ''' </summary>
    Private Class SecondaryValueCollector
        Inherits RecordParser

        Public Sub New(ByVal ipAddress As String, ByVal chkCommunityName As String, _
            ByVal timeout As Integer, ByRef resolver As ValueResolver)
            MyBase.New(resolver)

            AddValue(StringTable.GetString(123924), _
                resolver.GetValue(ipAddress, StringTable.GetString(123943), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
            AddValue(StringTable.GetString(124014), _
                resolver.GetValue(ipAddress, StringTable.GetString(124041), _
                chkCommunityName, timeout, False, True, False, False, ValueKinds.[Enum].None), _
                Cache)
        End Sub

    End Class

End Class
