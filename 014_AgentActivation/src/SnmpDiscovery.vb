Imports Hashing

''' <summary>
''' Walks a device's whole MIB for the MIBWalk command, over SNMPv3 when the profile has it on,
''' else with each community in turn until one answers. The values found go out through
''' splitWalkOut, keyed by OID.
''' </summary>
Public Class SnmpDiscovery

    Public Event splitWalkOut(ByVal line As Dictionary(Of String, MibResult))

    Private Const WalkRoot As String = "1.3.6.1"

    Private ReadOnly _address As String
    Private ReadOnly _useV3 As Boolean
    Private ReadOnly _context As String
    Private ReadOnly _useAuthentication As Boolean
    Private ReadOnly _authenticationDigest As String
    Private ReadOnly _usePrivacy As Boolean
    Private ReadOnly _privacyProtocol As String
    Private ReadOnly _user As String
    Private ReadOnly _authenticationSecret As String
    Private ReadOnly _privacySecret As String
    Private ReadOnly _communities As String()
    Private ReadOnly _timeout As Integer
    Private ReadOnly _retries As Integer

    Public Sub New(ByVal address As Net.IPAddress, ByVal useV3 As Boolean, ByVal context As String, ByVal useAuthentication As Boolean,
                   ByVal authenticationDigest As String, ByVal usePrivacy As Boolean, ByVal privacyProtocol As String, ByVal user As String,
                   ByVal authenticationSecret As String, ByVal privacySecret As String, ByVal communities As String(),
                   ByVal timeout As Integer, ByVal retries As Integer)
        _address = address.ToString()
        _useV3 = useV3
        _context = context
        _useAuthentication = useAuthentication
        _authenticationDigest = authenticationDigest
        _usePrivacy = usePrivacy
        _privacyProtocol = privacyProtocol
        _user = user
        _authenticationSecret = authenticationSecret
        _privacySecret = privacySecret
        _communities = communities
        _timeout = timeout
        _retries = retries
    End Sub

    ''' <summary>True when the device gave at least one value.</summary>
    Public Function SNMP_Walk() As Boolean
        For Each community As String In _communities
            Using client As New SnmpAgentClient(_retries)
                client.CreateAgentParameters(_address, _timeout, _useV3, _context, _useAuthentication, _authenticationDigest,
                                             _usePrivacy, _privacyProtocol, _user, _authenticationSecret, _privacySecret, community)
                Dim line As New Dictionary(Of String, MibResult)
                For Each result As MibResult In client.WalkMibResultsFrom(WalkRoot, community)
                    line(result.Oid) = result
                Next
                If line.Count > 0 Then
                    RaiseEvent splitWalkOut(line)
                    Return True
                End If
            End Using
        Next
        Return False
    End Function

End Class
