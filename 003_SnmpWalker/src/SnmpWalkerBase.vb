Imports SnmpSharpNet

''' <summary>
''' The SNMP session a walker stands on: CreateV2AgentParams opens the UDP target to one agent and
''' gives the parameters of the walk; GetNextV2 reads one step of it.
''' </summary>
Public MustInherit Class SnmpWalkerBase

    ''' <summary>The agents' UDP port; a test points it at a stand-in agent.</summary>
    Public Shared AgentPort As Integer = 161

    Private ReadOnly retries As Integer
    Private target As UdpTarget

    Protected Sub New(ByVal retries As Integer)
        Me.retries = retries
    End Sub

    ''' <summary>The version the last CreateV2AgentParams chose.</summary>
    Public Property CurrentSnmpVersion As SnmpVersion = SnmpVersion.Ver1

    ''' <summary>
    ''' SNMPv1 when bIsOverV1, else v2c. The community is sReadCom, or where that is empty the
    ''' public read community of the version; with none at all there are no parameters (Nothing).
    ''' </summary>
    Protected Function CreateV2AgentParams(ByVal ipAddress As String, ByVal timeout As Integer, ByVal bIsOverV1 As Boolean, ByVal sIdent As String,
                                           ByVal bPublicV2bulkSupport As Boolean, ByVal sReadComPublicV2 As String,
                                           ByVal bPublicV1trapSupport As Boolean, ByVal sReadComPublicV1 As String,
                                           ByVal sWriteCom As String, ByVal sReadCom As String, ByVal sEnterprise As String, ByVal sOid As String) As IAgentParameters
        Dim community As String = If(String.IsNullOrEmpty(sReadCom), If(bIsOverV1, sReadComPublicV1, sReadComPublicV2), sReadCom)
        If String.IsNullOrEmpty(community) Then Return Nothing

        Me.CurrentSnmpVersion = If(bIsOverV1, SnmpVersion.Ver1, SnmpVersion.Ver2)
        If Me.target IsNot Nothing Then Me.target.Close()
        Me.target = New UdpTarget(CType(New IpAddress(ipAddress), System.Net.IPAddress), AgentPort, timeout, Me.retries)
        Return New AgentParameters(Me.CurrentSnmpVersion, New OctetString(community), True)
    End Function

    ''' <summary>
    ''' Sends pdu for the OID after lastOid and returns what came back under rootOid, keyed by OID.
    ''' lastOid moves on to the last OID returned, or Nothing once the agent's answers leave the
    ''' subtree or its MIB ends. bError is set when the agent answers with an error other than v1's
    ''' noSuchName at the end of its MIB. With no answer the target throws.
    ''' </summary>
    Protected Function GetNextV2(ByVal pdu As Pdu, ByVal parameters As IAgentParameters, ByRef rootOid As Object, ByRef lastOid As Object, ByRef bError As Boolean) As Dictionary(Of String, SnmpEntry)
        Dim entries As New Dictionary(Of String, SnmpEntry)
        Dim root As Oid = If(TypeOf rootOid Is Oid, CType(rootOid, Oid), New Oid(CStr(rootOid)))

        pdu.VbList.Clear()
        pdu.VbList.Add(If(TypeOf lastOid Is Oid, CType(lastOid, Oid), New Oid(CStr(lastOid))))
        Dim response As SnmpPacket = Me.target.Request(pdu, parameters)

        bError = response.Pdu.ErrorStatus <> 0 AndAlso response.Pdu.ErrorStatus <> 2
        lastOid = Nothing
        If response.Pdu.ErrorStatus <> 0 Then Return entries

        For Each vb As Vb In response.Pdu.VbList
            If Not root.IsRootOf(vb.Oid) OrElse vb.Value.Type = SnmpConstants.SMI_ENDOFMIBVIEW Then
                lastOid = Nothing
                Exit For
            End If
            entries(vb.Oid.ToString()) = New SnmpEntry(vb.Oid.ToString()) With {.DataType = SnmpConstants.GetTypeName(vb.Value.Type), .Value = vb.Value.ToString(), .InternalValue = vb.Value}
            lastOid = vb.Oid
        Next
        Return entries
    End Function

End Class
