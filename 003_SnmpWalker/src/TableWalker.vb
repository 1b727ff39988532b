' Walks SNMP subtrees on one agent and collects every returned entry into a dictionary keyed by
' OID. The constructor stores agent address, community and version settings; Walk then builds
' agent parameters for each configured OID, pages through results with GetNextV2, and normalises
' some values before storing them. Progress is reported through events as each entry arrives, and
' Completed or Failed is raised once at the end. Results exposes the dictionary built by the most
' recent Walk.
Imports System.Net
Imports SnmpSharpNet

Public Class TableWalker
    Inherits SnmpWalkerBase
#Region " Constructor "

    ''' <summary>
    ''' Create and set the mandatory settings for SNMP 
    ''' </summary>
    ''' <param name="ip_Address">IP Address</param>
    ''' <param name="stryOid">Optional array of OIDs you want to populate</param>
    ''' <param name="iTimeout">Agent Timeout</param>
    ''' <param name="iConnAttempt">Connection retry attempts</param>
    Public Sub New(ByVal ip_Address As System.Net.IPAddress, _
                   ByVal bIsOverV1 As Boolean, ByVal sIdent As String, _
                   ByVal bPublicV2bulkSupport As Boolean, ByVal sReadComPublicV2 As String, _
                   ByVal bPublicV1trapSupport As Boolean, ByVal sReadComPublicV1 As String, _
                   ByVal sWriteCom As String, ByVal sReadCom As String, _
                   ByVal sEnterprise As String, ByVal stryOid() As String, _
                   Optional ByVal iTimeout As Integer = 2000, _
                   Optional ByVal iConnAttempt As Integer = 5)
        ' Field initializers run after the base constructor and before the assignments below, so
        ' every default declared with the fields is overwritten by the arguments passed here.
        MyBase.New(iConnAttempt)

        Me.m_sIPAddress = ip_Address.ToString
        Me.m_iAgentTimeout = iTimeout
        Me.m_stryOid = stryOid

        Me.m_bIsOverV1 = bIsOverV1
        Me.m_sIdent = sIdent
        Me.m_sReadComPublicV2 = sReadComPublicV2
        Me.m_sReadComPublicV1 = sReadComPublicV1
        Me.m_bPublicV2bulkSupport = bPublicV2bulkSupport
        Me.m_bPublicV1trapSupport = bPublicV1trapSupport
        Me.m_sWriteCom = sWriteCom
        Me.m_sReadCom = sReadCom
        Me.m_sEnterprise = sEnterprise

    End Sub


#End Region


#Region "Properties"

    Private m_sIPAddress As String
    Private m_iAgentTimeout As Integer
    ''' <summary>
    ''' If this is Nothing, the For Each in Walk throws, and the walk ends through Failed.
    ''' </summary>
    Private m_stryOid As String() 'this contains what oids you want to add to your requests
    Private m_iGlobalConounter As Long = 1
    Private m_iWalkItemCounter As Long = 0
    ''' <summary>
    ''' Stays Nothing until the first entry arrives, so a walk that finds nothing leaves Results as
    ''' Nothing.
    ''' </summary>
    Private m_dictMibWalkData As Dictionary(Of String, SnmpEntry)
    ''' <summary>
    ''' Compared with the minutes elapsed since Walk started, not since the current OID started.
    ''' </summary>
    Private m_iWalkRequestTimeoutMinutes As Integer = 10

    ''' <summary>
    ''' Walk picks the PDU type from the base class's CurrentSnmpVersion, not from this field.
    ''' </summary>
    Private m_SnmpVersion As SnmpVersion = SnmpVersion.Ver1
    Private m_iSNMPRetries As Integer = 0

    Private m_bPublicV2bulkSupport As Boolean = False
    Private m_sReadComPublicV2 As String = Resources.GetString(483)
    Private m_bPublicV1trapSupport As Boolean = False
    Private m_sReadComPublicV1 As String = Resources.GetString(483)
    Private m_sWriteCom As String = ""
    Private m_sReadCom As String = ""
    Private m_sEnterprise As String = ""
    Private m_bIsOverV1 As Boolean = False
    Private m_sIdent As String = ""

    ''' <summary>
    ''' Returns the live dictionary, the same instance that ResultsUpdated passes out.
    ''' </summary>
    Public ReadOnly Property Results() As Dictionary(Of String, SnmpEntry)
        Get
            Return m_dictMibWalkData
        End Get
    End Property
#End Region

#Region "Methods"

    Public Function Walk() As Boolean

        ' Resets the counters and the previous results, so each call starts from empty and never
        ' adds to an earlier walk.
        CleanInternalCounters()
        m_dictMibWalkData = Nothing
        Dim bSuccess As Boolean = True
        Dim bError As Boolean = False
        Dim snmpVal As Object = Nothing, startingOid As Object = Nothing

        Dim lastRefresh As DateTime = Now

        Try
            'loop through the oid list to do a basic walk
            For Each s As String In m_stryOid

                ' One parameter set is built per configured OID; a Nothing result aborts the whole
                ' walk through the throw below.
                Dim ParamsV2 As IAgentParameters = _
                    CreateV2AgentParams( _
                        m_sIPAddress, _
                        Me.m_iAgentTimeout, _
                        Me.m_bIsOverV1, _
                        m_sIdent, _
                        Me.m_bPublicV2bulkSupport, _
                        Me.m_sReadComPublicV2, _
                        Me.m_bPublicV1trapSupport, _
                        Me.m_sReadComPublicV1, _
                        m_sWriteCom, _
                        m_sReadCom, _
                        Me.m_sEnterprise, _
                        s)

                If Not (ParamsV2 Is Nothing) Then

                    startingOid = New Oid(Resources.GetString(66))

                    snmpVal = CallByName(startingOid, Resources.GetString(69), CallType.Get)

                    Dim pack As Pdu

                    ' Only Ver3 sends GetBulk; every other version steps one item at a time with
                    ' GetNext.
                    If MyBase.CurrentSnmpVersion = SnmpVersion.Ver3 Then
                        pack = New Pdu(PduType.GetBulk)
                    Else
                        pack = New Pdu(PduType.GetNext)

                    End If


                    System.Threading.Thread.Sleep(1000)

                    ' Nothing else in this loop reassigns snmpVal, so the walk ends only when
                    ' GetNextV2 sets it to Nothing.
                    While (Not (snmpVal Is Nothing))
                        Dim mibData As Object = GetNextV2(pack, ParamsV2, startingOid, snmpVal, bError)
                        If bError Then
                            Throw New Exception("VERY BAD0")
                        End If


                        For Each snmpOidID As String In CallByName(mibData, Resources.GetString(80), CallType.Get)

                            If m_dictMibWalkData Is Nothing Then m_dictMibWalkData = New Dictionary(Of String, SnmpEntry)

                            RaiseEvent OidFound(snmpOidID)
                            ' The counter is read before it is incremented, so the first event
                            ' reports 0 objects.
                            RaiseEvent CountChanged("SNMP Objects Walked: " & m_iWalkItemCounter.ToString)

                            Dim strProc As String = Nothing

                            Dim snmpResult As SnmpEntry = CType(mibData(snmpOidID), SnmpEntry)

                            ' Empty values and certain typed values get a replacement string; the
                            ' last branch takes precedence only when neither earlier test matched.
                            If Len(snmpResult.Value) < 1 Then
                                strProc = Resources.GetString(192)
                            ElseIf LCase(snmpResult.DataType) = Resources.GetString(104) AndAlso Trim(snmpResult.Value) = Resources.GetString(143) Then
                                strProc = Resources.GetString(150) & snmpResult.Value
                            ElseIf Not (snmpResult.InternalValue Is Nothing) Then
                                strProc = snmpResult.InternalString.Replace(Resources.GetString(173), Resources.GetString(176)) & Resources.GetString(179)
                            End If

                            If strProc Is Nothing Then
                                ' Dictionary.Add throws on a repeated key, which is caught below
                                ' and ends the walk as Failed.
                                m_dictMibWalkData.Add(snmpOidID, snmpResult)
                            Else
                                ' A replaced value is stored under the entry's own OidString
                                ' rather than the enumerated key.
                                m_dictMibWalkData.Add(snmpResult.OidString, New SnmpEntry(snmpResult.OidString) With {.DataType = snmpResult.DataType, .Value = strProc})
                            End If

                            m_iWalkItemCounter += 1
                            RaiseEvent ResultsUpdated(m_dictMibWalkData)


                        Next


                    End While

                Else
                    Throw New Exception(Resources.GetString(266))
                End If

                ' Checked only after an OID's subtree finishes, so one long subtree can run past
                ' the limit. With the default of 10, a check made 11 minute boundaries after the
                ' start throws.
                If DateDiff(Microsoft.VisualBasic.DateInterval.Minute, lastRefresh, Now) >= m_iWalkRequestTimeoutMinutes Then
                    Throw New Exception(String.Format(Resources.GetString(341), m_iWalkRequestTimeoutMinutes))
                End If

            Next
        Catch ex As Exception
            ' Any exception, including ones from event handlers, stops the remaining OIDs and
            ' turns the result into False.
            bSuccess = False

            Logger.ManageTheDCA(ex.Message, 0)

        End Try

        ' Exactly one of Completed or Failed is raised per call, after all logging.
        If bSuccess Then
            RaiseEvent Completed()
        Else
            RaiseEvent Failed()
        End If

        Return bSuccess

    End Function

    Private Sub CleanInternalCounters()
        ' Restores the same starting values the fields are declared with.
        m_iGlobalConounter = 1
        m_iWalkItemCounter = 0
    End Sub

    Private Function ExtractValueAsString(ByVal cvar As Object) As String

        ' Both Nothing and DBNull map to an empty string. Any other value goes through VB's String
        ' conversion, which throws for types it cannot convert.
        If IsNothing(cvar) OrElse IsDBNull(cvar) Then

            Return String.Empty

        End If

        Return CType(cvar, String)

    End Function

#End Region


#Region "Events Definition and Logg"

    Public Delegate Sub OidFoundHandler(ByVal sOID As String)
    Public Delegate Sub WalkFailedHandler()
    Public Delegate Sub CountChangedHandler(ByVal CountLabelContents As String)
    Public Delegate Sub WalkCompletedHandler()
    ''' <summary>
    ''' Handlers receive the live results dictionary, which keeps growing during the walk.
    ''' </summary>
    Public Delegate Sub ResultsUpdatedHandler(ByVal MibWalkItem As Dictionary(Of String, SnmpEntry))

    Public Event Completed As WalkCompletedHandler
    Public Event Failed As WalkFailedHandler
    Public Event ResultsUpdated As ResultsUpdatedHandler
    Public Event OidFound As OidFoundHandler
    Public Event CountChanged As CountChangedHandler

#End Region

End Class
