Imports SnmpSharpNet
Imports DalmeBex.DCA.Common.ScanData
Imports System.Text
Imports DalmeBex.DCA.Vendors
Imports System.Text.RegularExpressions
Imports DalmeBex.DCA.Common
Imports DalmeBex.DCA.Helpers.Extensions
Partial Public Class SnmpAgentClient
    Implements IDisposable

    ''' <summary>
    ''' Retry count handed to the UdpTarget that CreateAgentParameters builds. It is passed as an
    ''' Integer value, so changing it afterwards only affects targets built by a later
    ''' CreateAgentParameters call.
    ''' </summary>
    Private retryCountValue As Integer = 0
    ''' <summary>
    ''' Decides which parameters every request method sends. Ver3 uses secureParameters; any other
    ''' value makes the method build a fresh Ver1 AgentParameters from the community string.
    ''' CreateAgentParameters leaves it at Ver3 only when both engine discovery and validation
    ''' succeed, and otherwise at Ver1.
    ''' </summary>
    Private snmpVersionValue As SnmpVersion = SnmpVersion.Ver1

    ''' <summary>
    ''' These v3 settings are copied from the CreateAgentParameters arguments. BuildSecureParameters
    ''' reads them, and it can run again during rediscovery, so they must already be set before
    ''' DiscoverEngine is called.
    ''' </summary>
    Private snmpContextName As String = ""
    Private useAuth As Boolean = False
    Private authDigest As AuthenticationDigests = AuthenticationDigests.None
    Private usePriv As Boolean = False
    Private privProtocol As PrivacyProtocols = PrivacyProtocols.None
    Private snmpSecurityName As String = ""
    Private authSecret As String = ""
    Private privSecret As String = ""

    ''' <summary>
    ''' One logger shared by every instance and by the nested EncodingSettings class, which writes
    ''' its encoding errors here.
    ''' </summary>
    Private Shared ReadOnly snmpLog As New Logger(My.Resources.loggerSourceName, My.Resources.loggerEndDoWork)
    ''' <summary>The agents' UDP port; a test points it at a stand-in agent.</summary>
    Public Shared SnmpPort As Integer = 161


    ''' <summary>
    ''' Created by CreateAgentParameters, which every other request path relies on. GetRawValue,
    ''' SetOidValue and ValidateSecureParameters overwrite its Timeout, and that value stays for
    ''' later calls that do not set it, such as GetMibResult and the walks. After a v3 setup, for
    ''' example, requests run with the 1000 ms validation timeout until another method changes it.
    ''' </summary>
    Private target As UdpTarget
    ''' <summary>
    ''' Built by BuildSecureParameters and used for every request while the version is Ver3.
    ''' ValidateSecureParameters may clear its ContextName, so later requests can go out without the
    ''' context the caller asked for.
    ''' </summary>
    Private secureParameters As SecureAgentParameters

    ''' <summary>
    ''' Consulted by ToMibResult through its default indexer, keyed by OID text, to decode octet
    ''' strings that the library flags as hex.
    ''' </summary>
    Public Encodings As New EncodingSettings


    ''' <summary>
    ''' Only stores the retry count. The version stays Ver1 and target stays Nothing until
    ''' CreateAgentParameters runs, so that call must come before any request method.
    ''' </summary>
    Public Sub New(ByVal retries As Integer)
        Me.retryCountValue = retries
    End Sub

    ''' <summary>
    ''' Only takes effect when CreateAgentParameters next builds a target.
    ''' </summary>
    Public Property RetryCount() As Integer
        Get
            Return retryCountValue
        End Get
        Set(value As Integer)
            retryCountValue = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Ver3 here makes requests use secureParameters, which only CreateAgentParameters
    ''' fills in. CreateAgentParameters also overwrites this value on every call.
    ''' </summary>
    Public Property Version() As SnmpVersion
        Get
            Return snmpVersionValue
        End Get
        Set(value As SnmpVersion)
            snmpVersionValue = value
        End Set
    End Property

    ''' <summary>
    ''' Opens a new UdpTarget to the address and decides the protocol. For v3 it parses the digest
    ''' and privacy names, stores the credentials, discovers the agent's engine, builds the secure
    ''' parameters and then checks them with a test Get. Any failure along the way falls back to
    ''' Ver1 with the community string. Any exception, such as a malformed address or an unknown
    ''' enum name, is logged and makes the method return Nothing.
    ''' </summary>
    Public Function CreateAgentParameters(ByVal ipAddress As String, ByVal timeout As Integer, ByVal useSnmpV3 As Boolean, ByVal contextName As String, ByVal useAuthentication As Boolean, ByVal authenticationDigest As String, ByVal usePrivacy As Boolean, ByVal privacyProtocol As String, ByVal securityName As String, ByVal authenticationSecret As String, ByVal privacySecret As String, Optional ByVal community As String = "public") As IAgentParameters
        Try
            snmpLog.WriteDebug(My.Resources.loggerStartDoWork)

            ' Each library log entry is routed through the shared logger: entries flagged
            ' Important go at Error level and the rest at Info. IIf returns Object, which is why
            ' the result is cast back to LogLevel.
            Me.target = New UdpTarget(CType(New IpAddress(ipAddress), System.Net.IPAddress), SnmpPort, timeout, Me.retryCountValue, Sub(entry) snmpLog.Write(CType(IIf(entry.Important, Logger.LogLevel.Error, Logger.LogLevel.Info), Logger.LogLevel), entry.Message))

            If useSnmpV3 Then
                snmpLog.WriteDebug(My.Resources.loggerIsSnmpV3)

                ' Enum.Parse throws on names it does not know. Blank names are therefore replaced
                ' with the resource default first, and any other unknown name reaches the Catch,
                ' so the method returns Nothing.
                If String.IsNullOrEmpty(authenticationDigest) Then authenticationDigest = My.Resources.ni
                If String.IsNullOrEmpty(privacyProtocol) Then privacyProtocol = My.Resources.ni

                Me.snmpContextName = contextName
                Me.authDigest = DirectCast([Enum].Parse(GetType(AuthenticationDigests), authenticationDigest), AuthenticationDigests)
                Me.privProtocol = DirectCast([Enum].Parse(GetType(PrivacyProtocols), privacyProtocol), PrivacyProtocols)
                Me.useAuth = useAuthentication
                Me.usePriv = usePrivacy
                Me.snmpSecurityName = securityName
                Me.authSecret = authenticationSecret

                ' The version is set to Ver3 before discovery so the request methods treat the
                ' client as v3. Both failure branches below put it back to Ver1.
                Me.snmpVersionValue = SnmpVersion.Ver3
                Me.privSecret = privacySecret

                ' Starts from empty parameters. DiscoverEngine takes them ByRef and may hand back
                ' a rebuilt object that already carries the credentials.
                Dim discoveryParameters As New SecureAgentParameters
                If DiscoverEngine(discoveryParameters) Then
                    snmpLog.WriteDebug(My.Resources.loggerDiscoverySuccess)
                    ' BuildSecureParameters assigns Me.secureParameters itself and returns that
                    ' same object, so this assignment does not change which object is stored.
                    Me.secureParameters = BuildSecureParameters(discoveryParameters)

                    ' On a failed check, secureParameters stays built but goes unused, because
                    ' every request method picks secure parameters only when the version is Ver3.
                    If Not ValidateSecureParameters(Me.secureParameters) Then
                        snmpLog.WriteDebug(My.Resources.loggerSnmpV3AuthFailure & ipAddress & My.Resources.loggerUsingV2c)
                        Me.snmpVersionValue = SnmpVersion.Ver1
                    End If

                Else
                    snmpLog.WriteDebug(My.Resources.loggerDiscoveryFailure)
                    Me.snmpVersionValue = SnmpVersion.Ver1
                End If

            Else
                snmpLog.WriteDebug(My.Resources.loggerIsNotSnmpV3)
                Me.snmpVersionValue = SnmpVersion.Ver1

            End If

            ' The caller gets the same kind of parameters the request methods use, so the return
            ' value can be passed straight to SetOidValue.
            If Me.snmpVersionValue <> SnmpVersion.Ver3 Then
                Return New AgentParameters(SnmpVersion.Ver1, New OctetString(community), True)
            Else
                Return Me.secureParameters
            End If
        Catch ex As Exception
            snmpLog.WriteDebug(My.Resources.loggerCreateParamError, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the given parameters, which must be a SecureAgentParameters or the cast throws, so
    ''' the discovered engine data carries over. It then sets the context name as UTF-8 bytes and
    ''' the security level. Without authentication it uses noAuthNoPriv and ignores usePriv. With
    ''' authentication it uses authPriv when privacy is also on, and authNoPriv otherwise. Because
    ''' it also replaces Me.secureParameters, every call changes the parameters later requests use.
    ''' </summary>
    Private Function BuildSecureParameters(ByVal parameters As IAgentParameters) As SecureAgentParameters
        Me.secureParameters = New SecureAgentParameters(CType(parameters, SecureAgentParameters))
        Me.secureParameters.ContextName.Set(Encoding.UTF8.GetBytes(Me.snmpContextName))

        If Not Me.useAuth Then
            Me.secureParameters.noAuthNoPriv(Me.snmpSecurityName)
        ElseIf Me.useAuth Then
            If String.IsNullOrEmpty(CType(Me.authDigest, Integer)) Then Me.authDigest = CType(My.Resources.ni, Integer)
            If Me.usePriv Then
                If String.IsNullOrEmpty(CType(Me.privProtocol, Integer)) Then Me.privProtocol = CType(My.Resources.ni, Integer)
                Me.secureParameters.authPriv(Me.snmpSecurityName, Me.authDigest, Me.authSecret, Me.privProtocol, Me.privSecret)
            Else
                Me.secureParameters.authNoPriv(Me.snmpSecurityName, Me.authDigest, Me.authSecret)
            End If
        End If
        Return Me.secureParameters
    End Function

    ''' <summary>
    ''' Sends an empty PDU with a blank security name and Reportable set, so the agent answers with
    ''' its engine data. A reply whose USM engine time is 0 counts as unfinished: the parameters are
    ''' rebuilt with the credentials and the request is sent again. With maxAttempts at 2, two such
    ''' replies in a row take attempt to 3 and the method returns False. A missing reply also uses
    ''' up an attempt. Any exception returns False.
    ''' </summary>
    Private Function DiscoverEngine(ByRef parameters As SecureAgentParameters) As Boolean
        Dim success As Boolean = True
        Dim attempt As Integer = 1
        Dim maxAttempts As Integer = 2

        Try
            parameters.Reset()
            parameters.SecurityName.Set("")
            parameters.Reportable = True

            Dim response As SnmpV3Packet
            Dim discoveryPdu As New Pdu
            Do
                ' The cast requires a v3 packet. Any other reply type throws and is reported as a
                ' failed discovery.
                response = CType(Me.target.Request(discoveryPdu, parameters), SnmpV3Packet)

                If Not response Is Nothing Then
                    Select Case response.USM.EngineTime
                        Case 0
                            snmpLog.WriteDebug(My.Resources.loggerSnmpV3RediscoveryAttempting)
                            ' The rebuilt object replaces the caller's parameters through ByRef
                            ' and also becomes Me.secureParameters, so the second request carries
                            ' the security name and keys.
                            parameters = BuildSecureParameters(parameters)
                            attempt += 1
                            success = False
                        Case Else
                            success = True
                    End Select
                Else
                    attempt += 1
                    success = False
                End If
            Loop Until success Or attempt > maxAttempts

        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Checks the secure parameters with a Get of the test OID, using a copy so the check does not
    ''' alter the object passed in. An error status of 2 counts as valid. Status 0 counts as valid
    ''' unless the returned OID differs from the test OID. A reply naming the trap OID repeats the
    ''' request. Any other status first retries once without a context name, then fails. A missing
    ''' reply or an exception is also a failure.
    ''' </summary>
    Private Function ValidateSecureParameters(ByVal parameters As IAgentParameters, Optional ByVal timeout As Integer = 1000) As Boolean
        Dim valid As Boolean = True
        Try
            Dim testOid As String = My.Resources.s_0_0_2
            Dim secure As New SecureAgentParameters(CType(parameters, SecureAgentParameters))
            Dim testPdu As New Pdu(PduType.Get)

            testPdu.VbList.Add(testOid)
            ' This timeout is not restored afterwards, so it stays on the shared target for later
            ' requests.
            Me.target.Timeout = timeout

            Dim retry As Boolean
            Do
                retry = False
                Dim response As SnmpPacket = Me.SendRequest(testPdu, secure, False, Nothing)

                If Not response Is Nothing Then
                    Select Case response.Pdu.ErrorStatus
                        Case 2
                            valid = True
                        Case 0
                            Select Case True
                                ' Oid.Compare returns 0 on equality. Exit Select only leaves this
                                ' inner Select, after which the loop condition decides whether to
                                ' send again.
                                Case response.Pdu.VbList(0).Oid.Compare(New Oid(My.Resources.snmpTrapOID)) = 0
                                    snmpLog.WriteDebug(My.Resources.loggerValidateSnmpV3Success)
                                    retry = True
                                    Exit Select

                                Case response.Pdu.VbList(0).Oid.Compare(New Oid(testOid)) <> 0
                                    snmpLog.WriteDebug(My.Resources.loggerValidateSnmpV3FailureEndScan)
                                    valid = False
                                    Exit Select
                            End Select

                        Case Else

                            ' Clearing the context on the shared parameters, not just the copy,
                            ' means the retry and all later requests go without it. The recursive
                            ' call sees an empty context, so it cannot recurse again.
                            If Me.secureParameters.ContextName.Length > 0 Then
                                snmpLog.WriteDebug(My.Resources.loggerValidateContextNameRemove)
                                Me.secureParameters.ContextName.Set("")
                                'Try again with no ContextName
                                valid = ValidateSecureParameters(Me.secureParameters, timeout)
                            Else
                                ' Casts the reply to a v3 packet so the report error can be
                                ' translated for the log.
                                snmpLog.WriteDebug(My.Resources.loggerValidateSnmpV3Failed, SNMPV3ReportError.TranslateError(CType(response, SnmpV3Packet)))
                                valid = False
                            End If

                    End Select

                Else
                    snmpLog.WriteDebug(My.Resources.loggerSnmpV3NoPacket)
                    valid = False
                End If
            Loop While retry = True

        Catch ex As Exception
            valid = False

        End Try
        Return valid
    End Function

    ''' <summary>
    ''' Closes the socket only if CreateAgentParameters created one. The field is not reset, so a
    ''' second Dispose calls Close again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Me.target IsNot Nothing Then Me.target.Close()
    End Sub

    ''' <summary>
    ''' Requests go to the target built by CreateAgentParameters; host is not read. objectId is both
    ''' input and output. With getNext it ends up holding the OID the agent returned, or "" when
    ''' nothing follows. A plain Get leaves it unchanged unless the agent reports no value. The
    ''' result is the value text, or for getNext a separator-delimited string of OID, type and
    ''' value. On an exception the result is "" or, when nothingOnError is set, Nothing.
    ''' </summary>
    Public Function GetRawValue(ByVal host As String, ByRef objectId As String, Optional ByRef community As String = "public", Optional ByRef timeout As Integer = 50, Optional ByRef asHex As Boolean = False, Optional ByRef nothingOnError As Boolean = False, Optional ByRef getNext As Boolean = False, Optional ByRef requestFlag As Boolean = False, Optional ByRef state As MibStatus.ValueState = MibStatus.ValueState.Unknown) As String
        Dim result As String = ""
        Dim agentParameters As IAgentParameters
        ' Keeps a copy of the requested OID because the getNext branch clears objectId before the
        ' request is sent.
        Dim originalOid As String = IIf(Not String.IsNullOrEmpty(objectId), objectId.ToString, "")

        Try
            Me.target.Timeout = timeout

            Dim requestPdu As Pdu
            If getNext Then
                requestPdu = New Pdu(PduType.GetNext)
                requestPdu.VbList.Add(objectId)
                ' Clearing objectId before sending means that a missing reply or an exception
                ' leaves it "", which ends a caller's GetNext loop.
                objectId = ""
            Else
                requestPdu = New Pdu(PduType.Get)
                requestPdu.VbList.Add(objectId)
            End If

            ' A Ver1 community parameter set is built fresh on every call whenever the version is
            ' not Ver3.
            agentParameters = If(Me.snmpVersionValue = SnmpVersion.Ver3, Me.secureParameters, New AgentParameters(SnmpVersion.Ver1, New OctetString(community), True))

            Dim response As SnmpPacket = Me.SendRequest(requestPdu, agentParameters, requestFlag, state)

            If Not response Is Nothing Then
                If response.Pdu.VbCount > 0 Then
                    Dim varBind As Vb = response.Pdu.VbList(0)

                    ' Null, noSuchObject, noSuchInstance and endOfMibView all mean there is no
                    ' value at this point. The state is reported as Completed and objectId is
                    ' cleared.
                    If Array.IndexOf({SnmpConstants.SMI_NULL, SnmpConstants.SMI_NOSUCHOBJECT, SnmpConstants.SMI_NOSUCHINSTANCE, SnmpConstants.SMI_ENDOFMIBVIEW}, varBind.Value.Type) >= 0 Then
                        state = MibStatus.ValueState.Completed
                        objectId = ""
                    Else
                        Dim mibResult As MibResult = ToMibResult(varBind, asHex)
                        result = mibResult.ReturnedValue
                        If getNext Then
                            Dim returnedOid As String = varBind.Oid.ToString
                            ' If the agent answers GetNext with the same OID it was given, the
                            ' walk cannot advance. Both the OID and the value are blanked so the
                            ' caller stops.
                            If returnedOid = originalOid Then
                                objectId = ""
                                result = ""
                            Else
                                ' The same separator resource goes before the OID, the type and
                                ' the value, giving separator, OID, separator, type, separator,
                                ' value. The type arrives already wrapped in the prefix and suffix
                                ' that ToMibResult adds.
                                result = My.Resources.loggerSnmpGetOidExists & returnedOid & My.Resources.loggerSnmpGetOidExists & mibResult.DataType & My.Resources.loggerSnmpGetOidExists & result
                                If varBind.Value Is Nothing Then
                                    objectId = ""
                                Else
                                    objectId = returnedOid
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            snmpLog.WriteDebug(My.Resources.loggerSnmpGetError, ex)
            result = If(Not nothingOnError, "", Nothing)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Single Get that returns a MibResult. The initial result holds only the OID and is returned
    ''' unchanged when there is no reply, no varbinds or an exception. An end-of-data type marks it
    ''' Completed. Any other value replaces it with the converted result, stamped with the state
    ''' SendRequest produced.
    ''' </summary>
    Public Function GetMibResult(ByVal objectId As String, Optional ByVal community As String = "public") As MibResult
        Dim result As New MibResult(objectId)

        Dim state As MibStatus.ValueState = MibStatus.ValueState.Unknown

        Try
            Dim requestPdu As New Pdu(PduType.Get)
            requestPdu.VbList.Add(objectId)
            Dim agentParameters As IAgentParameters = If(Me.snmpVersionValue <> SnmpVersion.Ver3, New AgentParameters(SnmpVersion.Ver1, New OctetString(community), True), Me.secureParameters)

            Dim response As SnmpPacket = Me.SendRequest(requestPdu, agentParameters, False, state)

            If Not response Is Nothing Then
                If response.Pdu.VbCount > 0 Then
                    Dim varBind As Vb = response.Pdu.VbList(0)

                    If Array.IndexOf({SnmpConstants.SMI_NULL, SnmpConstants.SMI_NOSUCHOBJECT, SnmpConstants.SMI_NOSUCHINSTANCE, SnmpConstants.SMI_ENDOFMIBVIEW}, varBind.Value.Type) >= 0 Then
                        result.ValueState = MibStatus.ValueState.Completed
                    Else
                        result = ToMibResult(varBind)
                        result.ValueState = state
                    End If
                End If
            End If
        Catch ex As Exception
            snmpLog.WriteDebug(My.Resources.loggerSnmpGetError, ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Passes includeEmpty as True, so OIDs whose value is empty are kept. asHex keeps its default
    ''' of False.
    ''' </summary>
    Public Function WalkMibResults(ByVal rootOid As String, Optional ByVal community As String = "public") As MibResults
        Return Me.WalkMibResultsFrom(rootOid, community, True)
    End Function

    ''' <summary>
    ''' Builds the library value object for a Set from text, choosing the constructor by type. Parse
    ''' failures in those constructors throw to the caller. Null ignores the text. A type value
    ''' outside the enum yields Nothing.
    ''' </summary>
    Private Function CreateAsnValue(ByVal value As String, ByVal valueType As SmiType) As AsnType
        Dim asnValue As AsnType = Nothing
        Select Case valueType
            Case SmiType.Counter32
                asnValue = New Counter32(value)
            Case SmiType.Counter64
                asnValue = New Counter64(value)
            Case SmiType.Gauge32
                asnValue = New Gauge32(value)
            Case SmiType.Integer32
                asnValue = New Integer32(value)
            Case SmiType.IpAddress
                asnValue = New IpAddress(value)
            Case SmiType.Null
                asnValue = New Null
            Case SmiType.ObjectId
                asnValue = New Oid(value)
            Case SmiType.Opaque
                asnValue = New Opaque(value)
            Case SmiType.OctetString
                asnValue = New OctetString(value)
            Case SmiType.TimeTicks
                asnValue = New TimeTicks(value)
            Case SmiType.UInteger32
                asnValue = New UInteger32(value)
        End Select
        Return asnValue
    End Function

    ''' <summary>
    ''' Only selects the constructor in CreateAsnValue. Members are numbered 0 to 10 in declaration
    ''' order, not by their ASN.1 tag values.
    ''' </summary>
    Enum SmiType
        Counter32
        Counter64
        Gauge32
        Integer32
        IpAddress
        Null
        ObjectId
        Opaque
        OctetString
        TimeTicks
        UInteger32
    End Enum

    Public Structure VarBindInfo
        Public Oid As String
        Public Label As String
        Public Value As String
    End Structure

    ''' <summary>
    ''' Sends one Set with the caller's parameters, for example those returned by
    ''' CreateAgentParameters. It returns False when there is no reply, when a v3 Report PDU comes
    ''' back, when the error status is non-zero, or when anything throws, including value parsing.
    ''' objectId is read but never changed, and the timeout stays on the target afterwards.
    ''' </summary>
    Public Function SetOidValue(ByVal parameters As IAgentParameters, ByRef objectId As String, ByVal value As String, ByVal timeout As Integer, ByVal valueType As SmiType) As Boolean
        Try
            Me.target.Timeout = timeout
            Dim setPdu As New Pdu(PduType.Set)
            setPdu.VbList.Add(New Oid(objectId), CreateAsnValue(value, valueType))
            Dim response As SnmpPacket = Me.SendRequest(setPdu, parameters, False, Nothing)

            If response Is Nothing Then Return False
            If response.Pdu.Type = PduType.Report Then Return False
            If response.Pdu.ErrorStatus <> 0 Then Return False

        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Issues a GetNext from the resource OID through GetRawValue with nothingOnError and getNext
    ''' set. The returned text is the separator-delimited OID, type and value string that
    ''' GetNumericValue and DetectVendor parse. If GetRawValue hits an exception it returns Nothing,
    ''' and objectId has already been cleared, so that Nothing is what comes back here.
    ''' </summary>
    Public Function GetValue(ByRef host As String, Optional ByRef community As String = "public", Optional ByRef timeout As Integer = 50) As String
        Try
            Dim objectId As String = My.Resources.s_1_3_6_1_2_1_1_1_0
            Dim rawValue As String = Me.GetRawValue(host, objectId, community, timeout, False, True, True, False, MibStatus.ValueState.Unknown)

            Return If(objectId <> My.Resources.s_1_3_6_1_2_1_1_1_0, rawValue, "")
        Catch
            Return ""
        End Try
    End Function

    Public Function WalkValues(ByVal host As String, ByVal rootOid As String, Optional ByVal community As String = "public", Optional ByVal timeout As Integer = 50, Optional ByVal includeEmpty As Boolean = False, Optional ByVal asHex As Boolean = False) As Dictionary(Of String, String)
        Return Me.WalkValuesFrom(host, rootOid, "", community, timeout, includeEmpty, asHex)
    End Function

    ''' <summary>
    ''' Walks every OID under rootOidText, starting after startOidText when it is not blank. Each
    ''' pass calls WalkSubtree, which moves currentOid to the last OID it kept, or to Nothing when a
    ''' batch keeps none. currentOid is passed ByRef, so VB copies the updated value back into this
    ''' Object variable. Any exception, such as a Nothing start text or a key already present in the
    ''' dictionary, is logged and the entries gathered so far are returned.
    ''' </summary>
    Public Function WalkValuesFrom(ByVal host As String, ByVal rootOidText As String, ByVal startOidText As String, ByVal community As String, ByVal timeout As Integer, Optional ByVal includeEmpty As Boolean = False, Optional ByVal asHex As Boolean = False) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        Try
            Dim rootOid = New Oid(rootOidText)
            Dim currentOid As Object = If(startOidText.Trim() <> "", New Oid(startOidText), rootOid.Clone())
            Dim requestPdu As Pdu
            Dim agentParameters As IAgentParameters

            ' v3 walks use GetBulk with the secure parameters, while other versions step with
            ' GetNext and a community. The PDU object is reused across passes because WalkSubtree
            ' clears and refills its varbind list each time.
            If Me.Version = SnmpVersion.Ver3 Then
                requestPdu = New Pdu(PduType.GetBulk)
                agentParameters = Me.secureParameters
            Else
                requestPdu = New Pdu(PduType.GetNext)
                agentParameters = New AgentParameters(SnmpVersion.Ver1, New OctetString(community), True)
            End If

            ' This test compares text, so with root 1.3.6.1.2.1.1 a current OID of
            ' 1.3.6.1.2.1.10.5 also passes. WalkSubtree itself keeps only OIDs that
            ' rootOid.IsRootOf accepts.
            Do While currentOid IsNot Nothing AndAlso currentOid.ToString().StartsWith(rootOid.ToString())

                Dim subtree As Dictionary(Of String, MibResult) = WalkSubtree(requestPdu, agentParameters, rootOid, currentOid)
                For Each key In subtree.Keys

                    Dim mibResult As MibResult = subtree(key)

                    ' An entry is kept when includeEmpty is set, when its text is non-empty, or
                    ' when it has raw octets, so a string that decoded to nothing but has bytes
                    ' survives. asHex swaps in the hex text only for entries that have octets.
                    If (includeEmpty OrElse Not String.IsNullOrEmpty(mibResult.ReturnedValue) OrElse (mibResult.HexValue IsNot Nothing AndAlso mibResult.HexValue.Length > 0)) Then
                        If (asHex AndAlso mibResult.HexValue IsNot Nothing) Then
                            values.Add(key, mibResult.HexValueAsString)
                        Else
                            values.Add(key, mibResult.ReturnedValue)
                        End If
                    End If
                Next
            Loop

        Catch ex As Exception
            'Log the exception
            snmpLog.WriteError(My.Resources.loggerCommunities, ex.Message)
            snmpLog.WriteError(ex.StackTrace) 'Log stack trace
        End Try
        Return CType(IIf(Not values Is Nothing, values, New Dictionary(Of String, String)), Dictionary(Of String, String))
    End Function

    ''' <summary>
    ''' Same walk as WalkValuesFrom but always starts at the root and collects MibResult objects.
    ''' Unlike WalkValuesFrom, it keeps an entry only when the text is non-empty or includeEmpty is
    ''' set; raw octets alone do not count. When asHex applies, it overwrites ReturnedValue on the
    ''' result itself. Errors are logged and the partial list is returned.
    ''' </summary>
    Public Function WalkMibResultsFrom(ByVal rootOidText As String, ByVal community As String, Optional ByVal includeEmpty As Boolean = False, Optional ByVal asHex As Boolean = False) As MibResults
        Dim results As New MibResults()

        Try
            Dim rootOid = New Oid(rootOidText)
            Dim currentOid As Object = rootOid.Clone()
            Dim requestPdu As Pdu
            Dim agentParameters As IAgentParameters

            If Me.Version = SnmpVersion.Ver3 Then
                requestPdu = New Pdu(PduType.GetBulk)
                agentParameters = Me.secureParameters
            Else
                requestPdu = New Pdu(PduType.GetNext)
                agentParameters = New AgentParameters(SnmpVersion.Ver1, New OctetString(community), True)
            End If

            Do While currentOid IsNot Nothing AndAlso currentOid.ToString().StartsWith(rootOid.ToString())

                Dim subtree As Dictionary(Of String, MibResult) = WalkSubtree(requestPdu, agentParameters, rootOid, currentOid)
                For Each entry As KeyValuePair(Of String, MibResult) In subtree
                    Dim mibResult As MibResult = entry.Value

                    If (Not String.IsNullOrEmpty(mibResult.ReturnedValue) OrElse includeEmpty) Then
                        If asHex AndAlso mibResult.HexValue IsNot Nothing Then
                            mibResult.ReturnedValue = mibResult.HexValueAsString
                        End If
                        results.Add(mibResult)
                    End If
                Next
            Loop

        Catch ex As Exception
            snmpLog.WriteError(My.Resources.loggerMibResults, ex.Message)
            snmpLog.WriteDebug(ex.StackTrace)
        End Try
        Return results
    End Function

    ''' <summary>
    ''' Maps a numeric error code to a value state: 0 gives NotStarted, 9 and 12 give Failed, 17
    ''' gives Completed, and 1 to 8, 10, 11, 14 and 15 give Invalid. Anything else, such as 13, 16,
    ''' negatives or codes above 17, gives Unknown.
    ''' </summary>
    Public Shared Function MapErrorToState(ByVal errorCode As Integer) As MibStatus.ValueState
        Select Case errorCode
            Case 0
                Return MibStatus.ValueState.NotStarted
            Case 9, 12
                Return MibStatus.ValueState.Failed
            Case 17
                Return MibStatus.ValueState.Completed
            Case 1, 2, 3, 4, 5, 6, 7, 8
                Return MibStatus.ValueState.Invalid
            Case 10, 11
                Return MibStatus.ValueState.Invalid
            Case 14, 15
                Return MibStatus.ValueState.Invalid
            Case Else
                Return MibStatus.ValueState.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Sends one request starting at startOid and keeps each returned varbind that lies under
    ''' rootOid, differs from startOid and is not already collected. Every kept result carries the
    ''' state from SendRequest. For example, a batch returning .1.0, .2.0 and .3.0 under the root
    ''' yields three entries and leaves startOid at .3.0 for the next pass.
    ''' </summary>
    Public Function WalkSubtree(ByRef requestPdu As Pdu, ByVal parameters As IAgentParameters, ByVal rootOid As Oid, ByRef startOid As Oid, Optional ByRef requestFlag As Boolean = False) As Dictionary(Of String, MibResult)
        Dim state As MibStatus.ValueState
        Dim results As New Dictionary(Of String, MibResult)()
        Dim lastOid As Object = Nothing

        Try

            ' Clearing first is needed because callers pass the same PDU on every pass, and old
            ' varbinds would otherwise be re-sent.
            requestPdu.VbList.Clear()
            requestPdu.VbList.Add(startOid)

            Dim response As Object = Me.SendRequest(requestPdu, parameters, requestFlag, state)

            If response IsNot Nothing Then
                ' Late-bound: v3 replies carry their varbinds in ScopedPdu and others in Pdu, and
                ' the choice follows the client's current version.
                Dim varBinds As Object = If(Me.snmpVersionValue = SnmpVersion.Ver3, response.ScopedPdu.VbList, response.Pdu.VbList)

                For Each varBind As Object In varBinds

                    If rootOid.IsRootOf(CType(varBind.Oid, Oid)) And CType(varBind.Oid, Oid) <> startOid And Not results.ContainsKey(varBind.Oid.ToString()) Then
                        Dim mibResult As MibResult = ToMibResult(CType(varBind, Vb))
                        mibResult.ValueState = state
                        results.Add(varBind.Oid.ToString(), mibResult)
                        lastOid = varBind.Oid
                    End If
                Next
            End If

        Catch ex As Exception
            snmpLog.WriteDebug(ex.ToString)
            lastOid = Nothing

        Finally
            ' The Finally block always runs, so a reply with nothing new, a missing reply or an
            ' exception sets startOid to Nothing, which ends the caller's walk loop.
            startOid = lastOid
        End Try
        Return results
    End Function

    ''' <summary>
    ''' Converts a varbind into a MibResult, returning Nothing for a Nothing varbind. Octet strings
    ''' are decoded specially and also keep their raw bytes in HexValue. TimeTicks become
    ''' Milliseconds divided by 10, so 360000 ms gives "36000". Other types only set a type label
    ''' and fall back to the value's own ToString text. Every type label is wrapped in the prefix
    ''' and suffix resources.
    ''' </summary>
    Private Function ToMibResult(ByVal varBind As Vb, Optional ByVal asHex As Boolean = False) As MibResult
        Dim result As MibResult = Nothing

        If Not varBind Is Nothing Then
            Dim oidText As String = varBind.Oid.ToString()

            result = New MibResult(oidText)
            With varBind.Value

                Select Case .Type

                    Case SnmpConstants.SMI_STRING
                        result.DataType = My.Resources.litDataTypeString

                        Dim octets As OctetString = CType(varBind.Value, OctetString)
                        Dim bytes As Object = IIf(octets IsNot Nothing, octets.ToArray, Nothing)

                        If Not bytes Is Nothing AndAlso bytes.Length > 0 Then
                            ' For strings the library flags as hex, asHex gives the hex dump with
                            ' the separator resource removed. Otherwise the bytes are decoded with
                            ' the encoding chosen for this OID. Plain strings use the library's
                            ' own text.
                            If octets.IsHex Then

                                If asHex Then
                                    result.ReturnedValue = octets.ToHexString.Replace(My.Resources.litControlSpaceSingle, "")
                                Else
                                    result.ReturnedValue = Me.Encodings(oidText).GetString(CType(bytes, Byte()))
                                End If
                            Else
                                result.ReturnedValue = octets.ToString()
                            End If
                            result.HexValue = CType(octets, Byte())
                        End If

                    Case SnmpConstants.SMI_TIMETICKS
                        result.DataType = My.Resources.litDataTypeTimeticks

                        Dim ticks As TimeTicks = CType(varBind.Value, TimeTicks)
                        result.ReturnedValue = CStr(ticks.Milliseconds / 10)

                    Case SnmpConstants.SMI_OBJECTID
                        result.DataType = My.Resources.litDataTypeOid

                    Case SnmpConstants.SMI_INTEGER
                        result.DataType = My.Resources.litDataTypeInteger

                    Case SnmpConstants.SMI_IPADDRESS
                        result.DataType = My.Resources.litDataTypeIpaddress

                    Case SnmpConstants.SMI_COUNTER32
                        result.DataType = My.Resources.litDataTypeCounter32

                    Case SnmpConstants.SMI_COUNTER64
                        result.DataType = My.Resources.litDataTypeCounter64

                    Case SnmpConstants.SMI_GAUGE32
                        result.DataType = My.Resources.litDataTypeGauge32

                    Case SnmpConstants.SMI_NULL
                        result.DataType = My.Resources.litDataTypeNull

                    Case Else
                        result.DataType = My.Resources.litDataTypeUnknown

                End Select

                result.DataType = My.Resources.litDataTypePrefix & result.DataType & My.Resources.litDataTypeSuffix
                ' Empty octet strings and every non-string type reach this fallback and take the
                ' value's ToString text before invalid characters are stripped.
                If String.IsNullOrEmpty(result.ReturnedValue) Then result.ReturnedValue = .ToString

                result.ReturnedValue = result.ReturnedValue.StripInvalidCharacters()

            End With
        End If
        Return result
    End Function

    ''' <summary>
    ''' Finds an enterprise number and turns it into a vendor name. The number is read from the
    ''' lookup OID's reply. If that yields nothing above zero, the first non-blank, non-ignored
    ''' segment of the slash-separated fallback list is used, or, with no list, the GetValue reply
    ''' is tried. Exceptions are swallowed, so vendorId keeps whatever value it last had. Numbers
    ''' with no matching case leave the unknown resource.
    ''' </summary>
    Public Function DetectVendor(ByVal host As String, ByVal fallbackIds As String, Optional ByRef community As String = "public", Optional ByVal timeout As Integer = 50) As String
        Dim vendor As String = My.Resources.litOsTypeUnknown
        Dim vendorId As String = My.Resources.s_0
        Try
            Dim response As String = Trim(Me.GetRawValue(host, My.Resources.oidVendorLookup, community, timeout))
            vendorId = Me.ExtractValue(response)

            ' Val reads leading digits and gives 0 for text without them, so ExtractValue's "0"
            ' for no match also takes this path.
            If Val(vendorId) < 1 Then
                If Not String.IsNullOrEmpty(fallbackIds) Then

                    ' For example, "/674/11" splits into "", "674" and "11". The blank segment is
                    ' skipped and 674 is used, unless it equals the ignored-segment resource.
                    For Each candidate In fallbackIds.Split("/"c)
                        If Not String.IsNullOrEmpty(candidate) AndAlso Not candidate.Equals(My.Resources.litIgnoredSegment) Then
                            vendorId = candidate
                            Exit For
                        End If
                    Next

                Else
                    response = Me.GetValue(host, community, timeout)
                    vendorId = Me.ExtractValue(response)
                End If
            End If
        Catch
        End Try

        ' Val returns a Double, so a fractional value matches no case and the result stays
        ' unknown.
        Select Case Val(vendorId)
            Case 2435
                vendor = My.Resources.litOsTypeLinksyssec
            Case 1065, 1602, 5502, 7387
                vendor = My.Resources.litOsTypeWin2003
            Case 2021
                vendor = My.Resources.litOsTypeLinuxCentos
            Case 674
                vendor = My.Resources.litOsTypePrintserver
            Case 1248
                vendor = My.Resources.litOsTypePrintserverola
            Case 11, 1092, 11147, 16383, 16401
                vendor = My.Resources.litOsTypeHp
            Case 2, 5116, 5766, 5949, 6904, 11793, 19771, 20301, 22082
                vendor = My.Resources.litOsTypeCisco
            Case 1963
                vendor = My.Resources.litOsTypeMitel
            Case 2136, 2364, 2590, 9514, 18334
                vendor = My.Resources.litOsTypeSharp
            Case 1347
                vendor = My.Resources.litOsTypeCanon
            Case 641
                vendor = My.Resources.litOsTypeLexmark
            Case 3955, 915
                vendor = My.Resources.litOsTypeBrother
            Case 38191
                vendor = My.Resources.litOsTypeGeneric
            Case 4322
                vendor = My.Resources.litOsTypeXerox
            Case 1552
                vendor = My.Resources.litOsTypeKonica
            Case 666, 2001
                vendor = My.Resources.litOsTypeMinolta
            Case 258
                vendor = My.Resources.litOsTypeJalrovik
            Case 40093
                vendor = My.Resources.litOsTypeUkrnd
            Case 130, 367, 17656, 21094, 22163
                vendor = My.Resources.litOsTypeIbm
            Case 24807
                vendor = My.Resources.litOsTypeLinksys
            Case 23, 236
                vendor = My.Resources.litOsTypeError
            Case 2385, 1536
                vendor = My.Resources.litOsTypeSamsung
            Case 27278
                vendor = My.Resources.litOsTypeCorowireless
            Case 3369
                vendor = My.Resources.litOsTypeSymbolic
            Case 128
                vendor = My.Resources.litOsTypeApt
            Case 186, 136, 20008, 8072, 1129
                vendor = My.Resources.litOsTypeLinuxGeneric
            Case 253, 297, 9565, 11318
                vendor = My.Resources.litOsTypeLinuxFreebsd
        End Select
        Return vendor
    End Function

    ''' <summary>
    ''' Builds a regex pattern from resource strings and returns the resource-named group from the
    ''' first match, or "0" when nothing matches. A Nothing input makes Regex.Match throw, which
    ''' DetectVendor's empty Catch absorbs.
    ''' </summary>
    Public Function ExtractValue(ByVal text As String) As String
        Dim match As Match = Regex.Match(text, My.Resources.s_1_3_6_1_2_1_1_1_0.Replace(My.Resources.s_compilerTempRegex_1, My.Resources.s_period_1_3_6_1_4_1_8164_4_1_1) & My.Resources.s_enterpriseRegex)
        Dim value As String
        If match.Success Then
            value = match.Groups(My.Resources.s_1).Value
        Else
            value = CStr(0)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Uppercases the description and returns the first resource keyword found, checking in a fixed
    ''' order. A description containing several keywords gets whichever is checked first, so
    ''' reordering the checks changes results. The final check assigns rather than returns, which
    ''' has the same effect because it is last. A blank description or any runtime error gives "".
    ''' </summary>
    Public Function MatchVendorKeyword(ByVal description As String) As String
        On Error GoTo NoModel
        Dim vendor As String = ""
        If Trim(description) <> "" Then

            If InStr(UCase(description), My.Resources.litOsTypeIbm) > 0 Then
                Return My.Resources.litOsTypeIbm
            End If

            If InStr(UCase(description), My.Resources.litOsTypeBrother) > 0 Then
                Return My.Resources.litOsTypeBrother
            End If

            If InStr(UCase(description), My.Resources.litOsTypeLexmarkKeyword) > 0 Then
                Return My.Resources.litOsTypeLexmark
            End If

            If InStr(UCase(description), My.Resources.litOsTypeLinuxFreebsd) > 0 Then
                Return My.Resources.litOsTypeLinuxFreebsd
            End If

            If InStr(UCase(description), My.Resources.litOsTypeWin2003) > 0 Then
                Return My.Resources.litOsTypeWin2003
            End If

            If InStr(UCase(description), My.Resources.litOsTypeHpIp) > 0 Then
                Return My.Resources.litOsTypeHp
            End If

            If InStr(UCase(description), My.Resources.litOsTypeHpAlt) > 0 Then
                Return My.Resources.litOsTypeHp
            End If

            If InStr(UCase(description), My.Resources.litOsTypeLinksyssec) > 0 Then
                Return My.Resources.litOsTypeLinksyssec
            End If

            If InStr(UCase(description), My.Resources.litOsTypeCanon) > 0 Then
                Return My.Resources.litOsTypeCanon
            End If

            If InStr(UCase(description), My.Resources.litOsTypeNextlan) > 0 Then
                Return My.Resources.litOsTypeNextlan
            End If

            If InStr(UCase(description), My.Resources.litOsTypeAdditional) > 0 Then
                Return My.Resources.litOsTypeAdditional
            End If

            If InStr(UCase(description), My.Resources.litOsTypeKonica) > 0 Then
                vendor = (My.Resources.litOsTypeKonica)
            End If

        End If
NoModel:
        Return vendor
    End Function

    ''' <summary>
    ''' Takes the GetValue reply and skips the OID resource plus one more character, since Mid
    ''' starts at the OID's length plus 2. It then reads up to the first separator and converts that
    ''' text when it is numeric. A Nothing reply compares equal to "" in VB, so it yields 0. An
    ''' InStr position too large for a Short raises an error, and the handler also returns 0.
    ''' </summary>
    Public Function GetNumericValue(ByVal host As String, Optional ByRef community As String = "public", Optional ByRef timeout As Integer = 50) As Integer
        On Error GoTo ErrorHandler
        Dim number As Integer = 0
        Dim response As String
        Dim position As Short
        Dim numberText As String

        response = Me.GetValue(host, community, timeout)

        If response <> "" Then
            response = Mid(response, Len(My.Resources.s_1_3_6_1_2_1_1_1_0) + 2)
            position = InStr(1, response, My.Resources.s_compilerTempRegex_1)

            If position > 0 Then
                numberText = CStr(Mid(response, 1, position - 1))

                If IsNumeric(numberText) Then
                    number = CInt(Val(numberText))
                End If
            End If
        End If

        Return number
ErrorHandler:
        Return number
    End Function

    ''' <summary>
    ''' A Nothing array makes UBound raise an error, and a zero-length array has an upper bound of
    ''' -1; both count as empty.
    ''' </summary>
    Private Function IsArrayEmpty(ByRef values() As String) As Boolean
        On Error GoTo returnTrue
        If UBound(values) >= 0 Then
            Return False
        Else
            Return True
        End If
returnTrue:
        Return True
    End Function

    'Get the item at the given position in a delimited string
    Private Function GetDelimitedItem(ByRef text As String, ByRef index As Short, Optional ByRef delimiter As String = ";") As String
        ' Steps through the delimiters index times and returns the last item cut. Indexes of 0 or
        ' below behave like 1. For "a;b;c" with index 2, the first pass gives "a" and moves start
        ' to 3, and the second gives "b". Index 4 returns "", because Mid past the end of the text
        ' is empty. A runtime error returns whatever item had been cut so far.
        On Error GoTo errGetDelim
        Dim item As String = ""
        Dim start As Short = 1
        Dim found As Short

        If index > 0 Then
            found = 0
            start = 1

            For counter As Short = 1 To index
                found = CType(InStr(start, text, delimiter), Short)

                If found = 0 Then
                    item = Mid(text, start, Len(text))
                    start = Len(text) + 1
                Else
                    item = Mid(text, start, CType((found - start), Short))
                    start = found + 1

                End If
            Next
        Else
            found = CType(InStr(start, text, delimiter), Short)

            If found = 0 Then
                item = Mid(text, start, Len(text))
                start = Len(text) + 1
            Else
                item = Mid(text, start, CType((found - start), Short))
                start = found + 1
            End If
        End If
errGetDelim:
        Return item
    End Function

    ''' <summary>
    ''' Copies characters from CStr(value) up to the first occurrence of the separator resource,
    ''' then converts that prefix. Text without the separator converts whole. An empty prefix, or
    ''' one outside the Integer range, throws to the caller.
    ''' </summary>
    Private Function TruncateToInteger(ByVal value As Double) As Integer
        Dim integerPart As String = ""
        Dim position As Short
        Dim valueText As String = ""

        valueText = CStr(value)

        For position = 1 To Len(valueText)
            If Mid(valueText, position, 1) = My.Resources.s_compilerTempRegex_1 Then Exit For
            integerPart = integerPart + Mid(valueText, position, 1)
        Next position
        Return CType(integerPart, Integer)

    End Function

    ''' <summary>
    ''' Process-wide counter whose shared members can be used without an instance. Next increments
    ''' and reads under a lock, so concurrent callers get distinct values. Because counter starts at
    ''' 1, the first value returned is 2. After Integer.MaxValue has been returned, the next call
    ''' resets the counter to 1 and returns 1.
    ''' </summary>
    Private MustInherit Class SequenceGenerator
        Private Shared counter As Integer = 1
        Private Shared syncRoot As Object = New Object()

        Public Shared ReadOnly Property [Next]() As Integer
            Get
                SyncLock syncRoot
                    If counter = Integer.MaxValue Then
                        counter = 1
                    Else
                        counter += 1
                    End If
                    Return counter
                End SyncLock
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds a named encoding plus the region code, manufacturer key and OID prefixes that pick
    ''' per-OID overrides. The indexer resolves the base encoding and builds the override only once,
    ''' then asks that override for the encoding of each OID. When no name is set, when resolution
    ''' throws, or when the override returns Nothing, the indexer falls back to the ISO_8859_1
    ''' resource encoding. An instance from the parameterless constructor therefore always uses that
    ''' fallback.
    ''' </summary>
    Public Class EncodingSettings

        Protected Friend DisplayName As String = ""
        Protected Friend EncodingName As String = ""
        Protected Friend ManufacturerKey As String = ""
        Protected Friend RegionCode As String = ""
        Protected Friend OidPrefixes As List(Of String)

        Private resolvedEncoding As Boolean = False
        Private baseEncoding As Encoding
        Private encodingOverride As EncodingOverride

        Public Sub New(
            ByVal languageCode As String,
            ByVal displayNameValue As String,
            ByVal encodingNameValue As String,
            ByVal regionCodeValue As String,
            ByVal prefixes As List(Of String),
            ByVal manufacturerKeyValue As String)

            ' languageCode and regionCodeValue must not be Nothing, because ToUpper and Trim are
            ' called on them directly.
            Language = ""
            Language = languageCode.ToUpper()
            DisplayName = displayNameValue
            EncodingName = encodingNameValue
            ManufacturerKey = manufacturerKeyValue
            RegionCode = regionCodeValue.Trim().ToUpper()
            OidPrefixes = prefixes

        End Sub

        Public Sub New()
            Language = ""
        End Sub

        Public Property Language As String

        ''' <summary>
        ''' Becomes True after any indexer call that returned a per-OID encoding, and is never
        ''' reset.
        ''' </summary>
        Public ReadOnly Property HasResolvedEncoding() As Boolean
            Get
                Return resolvedEncoding
            End Get
        End Property

        Default Public ReadOnly Property EncodingFor(ByVal oidText As String) As Encoding
            Get
                Dim oidEncoding As Encoding = Nothing

                Try
                    If Not EncodingName.IsNullOrWhiteSpace() Then
                        ' Both objects are cached once built. Changing EncodingName, RegionCode,
                        ' ManufacturerKey or OidPrefixes after the first lookup therefore does not
                        ' affect an override that already exists.
                        If baseEncoding Is Nothing Then baseEncoding = Me.ResolveEncoding(EncodingName)
                        If encodingOverride Is Nothing Then encodingOverride = New EncodingOverride(baseEncoding, RegionCode, ManufacturerKey, OidPrefixes)
                        oidEncoding = encodingOverride.GetOidEncoding(oidText)
                    End If
                Catch ex As Exception
                    ' Exceptions such as Encoding.GetEncoding rejecting a name are logged, and the
                    ' lookup continues to the fallback encoding.
                    snmpLog.WriteError(My.Resources.loggerOtherGeneralException, ex.Message)
                    snmpLog.WriteDebug(ex.StackTrace) 'Log stack trace
                End Try

                If oidEncoding IsNot Nothing Then
                    resolvedEncoding = True
                    Return oidEncoding
                End If

                Return Encoding.GetEncoding(My.Resources.ISO_8859_1)
            End Get
        End Property

        ''' <summary>
        ''' Maps the trimmed name to an encoding by matching it against resource names. The first
        ''' matching case wins, so two names can lead to the same encoding, as the ISO_8859_4 cases
        ''' do. One name maps to UTF-8 and one to a LegacyEncoding instance. An unknown name returns
        ''' Nothing, which sends the indexer to its fallback.
        ''' </summary>
        Private Function ResolveEncoding(ByVal codeName As String) As Encoding
            Select Case codeName.Trim()
                Case My.Resources.Arabic_864
                    Return Encoding.GetEncoding(My.Resources.ENC_864)
                Case My.Resources.Arabic_ASMO_708
                    Return Encoding.GetEncoding(My.Resources.ENC_708)
                Case My.Resources.Arabic_Transparent_ASMO
                    Return Encoding.GetEncoding(My.Resources.ENC_720)
                Case My.Resources.Estonian_C4_ASCII
                    Return Encoding.GetEncoding(My.Resources.ENC_C4_ASCII)
                Case My.Resources.Hebrew_ISO_8859_8
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_8)
                Case My.Resources.Estonian_C4_ISO_8859_10
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_10)
                Case My.Resources.Arabic_ISO_8859_6
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_6)
                Case My.Resources.Estonian_C4_ISO_8859_13
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_13)
                Case My.Resources.Hebrew_ISO_8859_8_I
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_8_I)
                Case My.Resources.Estonian_C4_ISO_8859_4
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_4)
                Case My.Resources.Baltic_Rim_ISO_8859_4
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_4)
                Case My.Resources.Estonian_C4_Transparent_ASMO
                    Return Encoding.GetEncoding(My.Resources.ENC_500)
                Case My.Resources.Hebrew_Transparent_ASMO
                    Return Encoding.GetEncoding(My.Resources.ENC_710)
                Case My.Resources.Baltic_Transparent_ASMO
                    Return Encoding.GetEncoding(My.Resources.ENC_500_Baltic)
                Case My.Resources.Turkish_Transparent_ASMO
                    Return Encoding.GetEncoding(My.Resources.ENC_500_Turkish)
                Case My.Resources.Turkish_ISO_8859_9
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_9)
                Case My.Resources.Welsh_ISO_8859_14
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_14)
                Case My.Resources.Greek_ISO_8859_7
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_7)
                Case My.Resources.Latin_9_PC_858
                    Return Encoding.GetEncoding(My.Resources.ENC_858)
                Case My.Resources.Europe_HP_PiFont
                    Return Encoding.UTF8
                Case My.Resources.Cyrillic_ISO_8859_5
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_5)
                Case My.Resources.Ukrainian_KOI8_U
                    Return Encoding.GetEncoding(My.Resources.ENC_KOI8_U)
                Case My.Resources.Kazakh_KZ_1048
                    Return Encoding.GetEncoding(My.Resources.ENC_1048)
                Case My.Resources.Cyrillic_Windows_Code_Page_1251
                    Return New LegacyEncoding()
                Case My.Resources.Kazakh_PC_866
                    Return Encoding.GetEncoding(My.Resources.ENC_776)
                Case My.Resources.Russian_GOST_PC_866
                    Return Encoding.GetEncoding(My.Resources.ENC_866)
                Case My.Resources.Kyrgyz_KG_1048
                    Return Encoding.GetEncoding(My.Resources.ENC_1048_KG)
                Case My.Resources.Cyrillic_KOI8_R
                    Return Encoding.GetEncoding(My.Resources.ENC_KOI8_R)
                Case My.Resources.Mexico_NatBgs_Hp_PiFont
                    Return Encoding.GetEncoding(My.Resources.ENC_NatBgs)
                Case My.Resources.ISO_8859_8_Win_Code_Page_1255
                    Return Encoding.GetEncoding(My.Resources.ENC_1255)
                Case My.Resources.Europe_NatIsoLatin2_Win_Code_Page_1250
                    Return Encoding.GetEncoding(My.Resources.ENC_1250)
                Case My.Resources.Baltic_Windows_Code_Page_1257
                    Return Encoding.GetEncoding(My.Resources.ENC_1257)
                Case My.Resources.Hungarian_ISO_8859_2
                    Return Encoding.GetEncoding(My.Resources.ISO_8859_2)
                Case My.Resources.Europe_NatIsoLatin2_Alt
                    Return Encoding.GetEncoding(My.Resources.ENC_1250_Alt)
                Case My.Resources.Greek_Windows_Code_Page_1253
                    Return Encoding.GetEncoding(My.Resources.ENC_1253)
                Case My.Resources.Arabic_Windows_Code_Page_1256
                    Return Encoding.GetEncoding(My.Resources.ENC_1256)
                Case My.Resources.Turkish_Windows_Code_Page_1254
                    Return Encoding.GetEncoding(My.Resources.ENC_1254)
                Case My.Resources.Cyrillic_Russian_NatGost
                    Return Encoding.GetEncoding(My.Resources.ENC_1251)
                Case My.Resources.CSN_369103
                    Return Encoding.GetEncoding(My.Resources.ENC_852)
                Case My.Resources.Unicode_2_0
                    Return Encoding.GetEncoding(My.Resources.ENC_Unicode)
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class

End Class
