Imports System.Text
Imports Hashing

Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>
    ''' Reads values from one device over SNMP through the program's own SNMP client,
    ''' SnmpAgentClient. The readers call the same few reads under many names: one value (nine
    ''' arguments, the OID and the state passed by reference; a timeout of 0 keeps the previous
    ''' read's), a walk of a table (six arguments) and a walk that starts after a given OID (seven
    ''' arguments). Each name below leads to one of them.
    ''' </summary>
    Public Class ValueResolver
        Inherits SnmpAgentClient

        Private _timeout As Integer = 1000

        ''' <summary>The reply of the last SnmpGetNext.</summary>
        Public result As CacheEntry

        Public Sub New(ByVal retries As Integer)
            MyBase.New(retries)
        End Sub

#Region " Session "
        ''' <summary>Opens the session to the device; Nothing when it cannot be set up.</summary>
        Public Function CheckQuickConnectionSetup(ByVal ipAddress As String, ByVal timeout As Integer, ByVal useSnmpV3 As Boolean, ByVal contextName As String, ByVal useAuthentication As Boolean, ByVal authenticationDigest As String, ByVal usePrivacy As Boolean, ByVal privacyProtocol As String, ByVal securityName As String, ByVal authenticationSecret As String, ByVal privacySecret As String, Optional ByVal community As String = "public") As Object
            Return CreateAgentParameters(ipAddress, timeout, useSnmpV3, contextName, useAuthentication, authenticationDigest, usePrivacy, privacyProtocol, securityName, authenticationSecret, privacySecret, community)
        End Function

        Public Property SNMP_Retries() As Integer
            Get
                Return RetryCount
            End Get
            Set(ByVal value As Integer)
                RetryCount = value
            End Set
        End Property

        Public ReadOnly Property Settings() As ValueResolver
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The text encoding the device uses for the values under an OID.</summary>
        Public Function TextEncoding(ByVal oid As String) As Encoding
            Return Encodings(oid)
        End Function
#End Region

#Region " One value "
        ''' <summary>
        ''' Reads one value. With getNext the OID moves on to the next one the device holds ("" at
        ''' the end) and the reply carries that OID, its type and its value. state tells how the read
        ''' went; a failed read gives "" or, with nothingOnError, Nothing.
        ''' </summary>
        Public Overloads Function GetValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            If timeout > 0 Then _timeout = timeout Else timeout = _timeout
            Dim mibState As MibStatus.ValueState = MibStatus.ValueState.Unknown
            Dim reply As String = GetRawValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, mibState)
            Select Case mibState
                Case MibStatus.ValueState.Completed
                    state = If(reply Is Nothing, ValueKinds.[Enum].NoResponse, ValueKinds.[Enum].NotPresent)
                Case MibStatus.ValueState.Failed, MibStatus.ValueState.Invalid
                    state = ValueKinds.[Enum].Error
                Case Else
                    state = If(reply Is Nothing, ValueKinds.[Enum].NoResponse, If(reply = "", ValueKinds.[Enum].NotPresent, ValueKinds.[Enum].Ok))
            End Select
            Return reply
        End Function

        Public Function _GetValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function ce1fda039adb546ca37c54a9b02b5fb55(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function QueryValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function Resolve(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function GetOidValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function readOID(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function GetSingleOid(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function funcSnmpGet(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function GetNextValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function GetCounterValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function Query(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function GetSingle(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function FetchValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function Fetch(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function ReadValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function strSNMPDataLookupString(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function GetSnmpValue(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function snmpGetAsString(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function IsInService(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Function GetSnmpValuesWalk(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function
        Public Overloads Function QueryTable(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, Optional ByRef state As ValueKinds.[Enum] = ValueKinds.[Enum].None) As String
            Return GetValue(host, oid, community, timeout, asHex, nothingOnError, getNext, requestFlag, state)
        End Function

        ''' <summary>Steps once past oid, which moves on to the OID read; the reply is also kept in result.</summary>
        Public Function SnmpGetNext(ByVal community As String, ByRef oid As String, ByVal host As String, ByVal timeout As Integer) As String
            Dim state As ValueKinds.[Enum]
            Dim reply As String = GetValue(host, oid, community, timeout, False, True, True, False, state)
            result = CacheEntry.Create(state, reply)
            Return reply
        End Function
#End Region

#Region " Walks "
        Public Function GetData(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function OidWalk(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function Walk(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function QueryValues(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function GetBulk(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function GetValues(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function GetTable(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function GetSnmpTable(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function WalkOID(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function getTableEx(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function SnmpWalk(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function GetSnmpValues(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function GetWebValues(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function snmpGetTable(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function WalkTable(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function c99dd15c4e41de499faa0142170b1b4a4(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Overloads Function WalkValues(ByVal host As String, ByVal rootOid As String, ByVal startOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValuesFrom(host, rootOid, startOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Overloads Function QueryTable(ByVal host As String, ByVal rootOid As String, ByVal startOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValuesFrom(host, rootOid, startOid, community, timeout, includeEmpty, asHex)
        End Function
        Public Function cf2b2e7dfe7791be8992f471f72fc2787(ByVal host As String, ByVal rootOid As String, ByVal startOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Dictionary(Of String, String)
            Return WalkValuesFrom(host, rootOid, startOid, community, timeout, includeEmpty, asHex)
        End Function

        ''' <summary>The number of values under an OID.</summary>
        Public Function GetCount(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Integer
            Return WalkValues(host, rootOid, community, timeout, includeEmpty, asHex).Count
        End Function

        Public Function ReadCount(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Integer
            Return GetCount(host, rootOid, community, timeout, includeEmpty, asHex)
        End Function

        ''' <summary>The first non-empty value under an OID, or "".</summary>
        Public Function OIDWalkLookUp(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As String
            For Each value As String In WalkValues(host, rootOid, community, timeout, includeEmpty, asHex).Values
                If Not String.IsNullOrEmpty(value) Then Return value
            Next
            Return ""
        End Function

        ''' <summary>The values under an OID as items, each with its OID.</summary>
        Public Function GetOidLookupDictionary(ByVal rootOid As String, ByVal community As String, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As ResultSet
            Dim items As New ResultSet
            For Each pair As KeyValuePair(Of String, String) In WalkValues("", rootOid, community, 0, includeEmpty, asHex)
                items.Add(New ResultItem(pair.Key, pair.Value, Nothing))
            Next
            Return items
        End Function

        ''' <summary>One value read as its bytes.</summary>
        Public Function objSnmpGetBytes(ByVal oid As String, ByVal community As String) As ResultItem
            Dim hexText As String = GetValue("", oid, community, 0, True, False, False, False)
            Return New ResultItem(oid, hexText, ResultItem.HexToBytes(hexText))
        End Function
#End Region

#Region " Media counters "
        ' The OIDs of the device's media counters are in the string table that is absent from the
        ' source, so none of these can be read: each gives Nothing, no reply.
        Public Function GetStart(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As String
            Return Nothing
        End Function

        Public Function GetDocuments(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As String
            Return Nothing
        End Function

        Public Function GetCopy(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As String
            Return Nothing
        End Function

        Public Function GetDevice(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As String
            Return Nothing
        End Function

        Public Function GetFax(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As String
            Return Nothing
        End Function

        Public Function GetScan(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As String
            Return Nothing
        End Function

        Public Function GetResetDevice(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As String
            Return Nothing
        End Function
#End Region

#Region " Device identity "
        Public Function GetShrinkLeft(ByVal host As String, ByVal fallbackIds As String, ByVal community As String, ByVal timeout As Integer) As String
            Return DetectVendor(host, fallbackIds, community, timeout)
        End Function

        Public Function ParseCategoryResult(ByVal text As String) As String
            Return ExtractValue(text)
        End Function

        Public Function QueryFallback(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As String
            Return GetValue(host, community, timeout)
        End Function

        Public Function GetEnterpriseId(ByVal host As String, ByVal community As String, ByVal timeout As Integer) As Integer
            Return GetNumericValue(host, community, timeout)
        End Function

        Public Function funcGetAuthentication(ByVal description As String) As String
            Return MatchVendorKeyword(description)
        End Function
#End Region

    End Class
End Namespace
