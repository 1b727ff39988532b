' Reads adapter details from the .NET network-information API, either as a list over every
' Ethernet-type adapter or as one value from the adapter matched by id or description. Two private
' workers do all the reading, each steered by a NetworkInfoKind value. The public Get methods are
' thin wrappers that fix the kind, include non-operational adapters (except GetActiveDescriptions)
' and leave out IPv6. FindRegistryAddress matches registry values under the Tcpip Interfaces key
' against the adapter id list and then resolves one description. GetDalmeBexAddresses gathers the
' strings produced by an IpRangeEnumerable, and ReceiveState is a plain holder of public fields.
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports DalmeBex.Common

''' <summary>
''' Keeps no state: every call re-runs GetAllNetworkInterfaces, so results reflect the adapters at
''' call time, and two calls can disagree if adapters change in between.
''' </summary>
Public Class NetworkAddressFinder

    ''' <summary>
    ''' Indicates which value of a network interface the lookup functions return.
    ''' </summary>
    Private Enum NetworkInfoKind As Integer
        ''' <summary>
        ''' The numeric values are never read; both workers only compare against the members, so
        ''' renumbering them changes nothing within this class.
        ''' </summary>
        Id = 0
        Description = 1
        Name = 2
        PhysicalAddress = 3
        UnicastAddress = 4
        SubnetMask = 5
        DnsServer = 6
        Gateway = 7
    End Enum

    ''' <summary>
    ''' Walks every adapter and appends the chosen value to one flat list. Id, Description, Name and
    ''' PhysicalAddress add exactly one entry per adapter that passes the filters. The address kinds
    ''' add zero or more entries for an adapter that is Up, and a single "" for one that is not.
    ''' Lists of different kinds are therefore not index-aligned with each other.
    ''' </summary>
    Private Function GetNetworkInterfaceAddresses(ByVal vReturnValue As NetworkInfoKind, _
                                                  Optional ByVal vIncludeNonOperationalNic As Boolean = True, _
                                                  Optional ByVal vIncludeIPv6 As Boolean = False) As List(Of String)
        Dim vAllAddresses As New List(Of String)
        Dim vNetInterfaces() As NetworkInformation.NetworkInterface = NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        For vInterfaceIndex As Integer = 0 To vNetInterfaces.Length - 1
            ' Only these five Ethernet types are read; wireless, loopback, tunnel and every other
            ' type match no Case and are skipped without even a placeholder entry.
            Select Case vNetInterfaces(vInterfaceIndex).NetworkInterfaceType
                Case NetworkInformation.NetworkInterfaceType.GigabitEthernet, _
                     NetworkInformation.NetworkInterfaceType.Ethernet, _
                     NetworkInformation.NetworkInterfaceType.Ethernet3Megabit, _
                     NetworkInformation.NetworkInterfaceType.FastEthernetFx, _
                     NetworkInformation.NetworkInterfaceType.FastEthernetT
                    Dim vNetOperationalStatus As NetworkInformation.OperationalStatus = vNetInterfaces(vInterfaceIndex).OperationalStatus
                    ' With vIncludeNonOperationalNic False, adapters whose status is anything but
                    ' Up are dropped entirely; with True, they pass and get an entry.
                    If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up OrElse vIncludeNonOperationalNic Then
                        If vReturnValue = NetworkInfoKind.Description Then
                            vAllAddresses.Add(vNetInterfaces(vInterfaceIndex).Description.ToString)
                        ElseIf vReturnValue = NetworkInfoKind.Name Then
                            vAllAddresses.Add(vNetInterfaces(vInterfaceIndex).Name.ToString)
                        ElseIf vReturnValue = NetworkInfoKind.PhysicalAddress Then
                            ' Bytes become two upper-case hex digits joined by dashes, e.g.
                            ' 0x00,0x1A,0x2B gives "00-1A-2B"; an adapter with no address bytes
                            ' yields "".
                            Dim mac As String = ""
                            Dim bytes() As Byte = vNetInterfaces(vInterfaceIndex).GetPhysicalAddress().GetAddressBytes()
                            For i As Integer = 0 To bytes.Length - 1
                                mac += bytes(i).ToString("X2")
                                If i <> bytes.Length - 1 Then
                                    mac += "-"
                                End If
                            Next
                            vAllAddresses.Add(mac)
                        ElseIf vReturnValue = NetworkInfoKind.UnicastAddress Then
                            ' Addresses are only read from Up adapters; a non-Up adapter that got
                            ' past the filter contributes a single "" instead.
                            If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up Then
                                For Each vAddress As NetworkInformation.UnicastIPAddressInformation In vNetInterfaces(vInterfaceIndex).GetIPProperties().UnicastAddresses
                                    If vAddress.Address.AddressFamily = AddressFamily.InterNetworkV6 Then 'IPv6
                                        If vIncludeIPv6 Then
                                            vAllAddresses.Add(vAddress.Address.ToString)
                                        End If
                                    Else
                                        vAllAddresses.Add(vAddress.Address.ToString)
                                    End If
                                Next
                            Else
                                vAllAddresses.Add("")
                            End If
                        ElseIf vReturnValue = NetworkInfoKind.SubnetMask Then
                            If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up Then
                                ' Only IPv4 entries are read, whatever vIncludeIPv6 says: the
                                ' mask of an IPv6 entry reads as all zeros.
                                For Each vUnicastIPInfo As NetworkInformation.UnicastIPAddressInformation In vNetInterfaces(vInterfaceIndex).GetIPProperties.UnicastAddresses
                                    If vUnicastIPInfo.Address.AddressFamily = AddressFamily.InterNetwork AndAlso vUnicastIPInfo.IPv4Mask.ToString <> "" Then
                                        vAllAddresses.Add(vUnicastIPInfo.IPv4Mask.ToString)
                                    End If
                                Next
                            Else
                                vAllAddresses.Add("")
                            End If
                        ElseIf vReturnValue = NetworkInfoKind.DnsServer Then
                            If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up Then
                                ' DNS servers follow the same IPv6 rule as unicast addresses: IPv6
                                ' entries are added only when vIncludeIPv6 is True, and every
                                ' other family is always added.
                                For Each vDnsIPAddress As IPAddress In vNetInterfaces(vInterfaceIndex).GetIPProperties().DnsAddresses
                                    If vDnsIPAddress.AddressFamily = AddressFamily.InterNetworkV6 Then 'v6
                                        If vIncludeIPv6 Then
                                            vAllAddresses.Add(vDnsIPAddress.ToString)
                                        End If
                                    Else
                                        vAllAddresses.Add(vDnsIPAddress.ToString)
                                    End If
                                Next
                            Else
                                vAllAddresses.Add("")
                            End If
                        ElseIf vReturnValue = NetworkInfoKind.Gateway Then
                            If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up Then
                                ' Gateways are added whatever their address family; vIncludeIPv6
                                ' is not consulted here.
                                For Each vGatewayIPAddress As NetworkInformation.GatewayIPAddressInformation In vNetInterfaces(vInterfaceIndex).GetIPProperties().GatewayAddresses
                                    vAllAddresses.Add(vGatewayIPAddress.Address.ToString)
                                Next
                            Else
                                vAllAddresses.Add("")
                            End If
                        ElseIf vReturnValue = NetworkInfoKind.Id Then
                            vAllAddresses.Add(vNetInterfaces(vInterfaceIndex).Id)
                        End If
                    End If
            End Select
        Next
        Return vAllAddresses
    End Function

    ''' <summary>
    ''' Returns one value from the first adapter whose Id or Description equals vAdapter. Unlike the
    ''' list version it does not filter by adapter type. Only Id and Description are meaningful for
    ''' vDescriptionOrId; any other kind matches nothing, and the result is "".
    ''' </summary>
    Private Function GetNetworkInterfaceAddress(ByVal vAdapter As String, ByVal vDescriptionOrId As NetworkInfoKind, _
                                                ByVal vReturnValue As NetworkInfoKind, _
                                                Optional ByVal vIncludeNonOperationalNic As Boolean = True, _
                                                Optional ByVal vIncludeIPv6 As Boolean = False) As String
        Dim vAllInterfaces() As NetworkInformation.NetworkInterface = NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        For Each vNetInterface As NetworkInformation.NetworkInterface In vAllInterfaces
            ' Adapters that do not match are skipped. Matching on Description can hit several
            ' adapters; the first one that yields a value wins.
            If Not (vDescriptionOrId = NetworkInfoKind.Id AndAlso vNetInterface.Id = vAdapter) AndAlso _
               Not (vDescriptionOrId = NetworkInfoKind.Description AndAlso vNetInterface.Description = vAdapter) Then
                Continue For
            End If
            Dim vNetOperationalStatus As NetworkInformation.OperationalStatus = vNetInterface.OperationalStatus
            ' A matching adapter that is not Up, when non-operational adapters are excluded, is
            ' passed over and the search continues with later matches.
            If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up OrElse vIncludeNonOperationalNic Then
                If vReturnValue = NetworkInfoKind.Description Then
                    Return vNetInterface.Description.ToString
                ElseIf vReturnValue = NetworkInfoKind.Name Then
                    Return vNetInterface.Name.ToString
                ElseIf vReturnValue = NetworkInfoKind.PhysicalAddress Then
                    Dim mac As String = ""
                    Dim bytes() As Byte = vNetInterface.GetPhysicalAddress().GetAddressBytes()
                    For i As Integer = 0 To bytes.Length - 1
                        mac += bytes(i).ToString("X2")
                        If i <> bytes.Length - 1 Then
                            mac += "-"
                        End If
                    Next
                    Return mac
                ElseIf vReturnValue = NetworkInfoKind.UnicastAddress Then
                    If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up Then
                        ' Returns the first qualifying address. If an Up adapter has none (e.g.
                        ' only IPv6 while vIncludeIPv6 is False), the loop ends without returning
                        ' and the search moves on to further matching adapters.
                        For Each vAddress As NetworkInformation.UnicastIPAddressInformation In vNetInterface.GetIPProperties().UnicastAddresses
                            If vAddress.Address.AddressFamily = AddressFamily.InterNetworkV6 Then 'IPv6
                                If vIncludeIPv6 Then
                                    Return vAddress.Address.ToString
                                End If
                            Else
                                Return vAddress.Address.ToString
                            End If
                        Next
                    Else
                        Return ""
                    End If
                ElseIf vReturnValue = NetworkInfoKind.SubnetMask Then
                    If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up Then
                        For Each vUnicastIPInfo As NetworkInformation.UnicastIPAddressInformation In vNetInterface.GetIPProperties.UnicastAddresses
                            If vUnicastIPInfo.Address.AddressFamily = AddressFamily.InterNetwork AndAlso vUnicastIPInfo.IPv4Mask.ToString <> "" Then
                                Return vUnicastIPInfo.IPv4Mask.ToString
                            End If
                        Next
                    Else
                        Return ""
                    End If
                ElseIf vReturnValue = NetworkInfoKind.DnsServer Then
                    If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up Then
                        For Each vDnsIPAddress As IPAddress In vNetInterface.GetIPProperties().DnsAddresses
                            If vDnsIPAddress.AddressFamily = AddressFamily.InterNetworkV6 Then 'v6
                                If vIncludeIPv6 Then
                                    Return vDnsIPAddress.ToString
                                End If
                            Else
                                Return vDnsIPAddress.ToString
                            End If
                        Next
                    Else
                        Return ""
                    End If
                ElseIf vReturnValue = NetworkInfoKind.Gateway Then
                    If vNetOperationalStatus = NetworkInformation.OperationalStatus.Up Then
                        ' Returns the first gateway in whatever order the adapter reports them;
                        ' with no gateway, the search continues to the next adapter.
                        For Each vGatewayIPAddress As NetworkInformation.GatewayIPAddressInformation In vNetInterface.GetIPProperties().GatewayAddresses
                            Return vGatewayIPAddress.Address.ToString
                        Next
                    Else
                        Return ""
                    End If
                ElseIf vReturnValue = NetworkInfoKind.Id Then
                    Return vNetInterface.Id
                End If
            End If
        Next
        ' Reached when no adapter matched, or no matching adapter produced a value.
        Return ""
    End Function

    ''' <summary>
    ''' Lists unicast addresses of all Ethernet adapters, including non-Up ones, which each
    ''' contribute "", and excludes IPv6.
    ''' </summary>
    Public Function GetIPAddresses() As String()
        Return GetNetworkInterfaceAddresses(NetworkInfoKind.UnicastAddress, True, False).ToArray
    End Function

    ''' <summary>
    ''' Yields one IPv4 mask per IPv4 address of each Up adapter, plus "" per non-Up adapter, so its
    ''' entries can line up with GetIPAddresses only when every adapter has just IPv4 addresses.
    ''' </summary>
    Public Function GetSubnetMasks() As String()
        Return GetNetworkInterfaceAddresses(NetworkInfoKind.SubnetMask, True, False).ToArray
    End Function

    Public Function GetDescriptions() As String()
        Return GetNetworkInterfaceAddresses(NetworkInfoKind.Description, True, False).ToArray
    End Function

    Public Function GetDnsServers() As String()
        Return GetNetworkInterfaceAddresses(NetworkInfoKind.DnsServer, True, False).ToArray
    End Function

    ''' <summary>
    ''' The ids returned here are the keys that the ById lookups below expect.
    ''' </summary>
    Public Function GetInterfaceIds() As String()
        Return GetNetworkInterfaceAddresses(NetworkInfoKind.Id, True, False).ToArray
    End Function

    Public Function GetIPAddressById(ByVal vAdapter As String) As String
        Return GetNetworkInterfaceAddress(vAdapter, _
                                          NetworkInfoKind.Id, _
                                          NetworkInfoKind.UnicastAddress, True, False)
    End Function

    Public Function GetSubnetMaskById(ByVal vAdapter As String) As String
        Return GetNetworkInterfaceAddress(vAdapter, _
                                          NetworkInfoKind.Id, _
                                          NetworkInfoKind.SubnetMask, True, False)
    End Function

    Public Function GetGatewayById(ByVal vAdapter As String) As String
        Return GetNetworkInterfaceAddress(vAdapter, _
                                          NetworkInfoKind.Id, _
                                          NetworkInfoKind.Gateway, True, False)
    End Function

    ''' <summary>
    ''' With duplicate descriptions, the first matching adapter in GetAllNetworkInterfaces order
    ''' decides the id.
    ''' </summary>
    Public Function GetIdByDescription(ByVal name As String) As String
        Return GetNetworkInterfaceAddress(name, _
                                          NetworkInfoKind.Description, _
                                          NetworkInfoKind.Id, True, False)
    End Function

    Public Function GetDescriptionById(ByVal vAdapter As String) As String
        Return GetNetworkInterfaceAddress(vAdapter, _
                                          NetworkInfoKind.Id, _
                                          NetworkInfoKind.Description, True, False)
    End Function

    Public Function GetMacAddressById(ByVal vAdapter As String) As String
        Return GetNetworkInterfaceAddress(vAdapter, _
                                          NetworkInfoKind.Id, _
                                          NetworkInfoKind.PhysicalAddress, True, False)
    End Function

    'Get the descriptions of the operational nics only
    Public Function GetActiveDescriptions() As String()
        Return GetNetworkInterfaceAddresses(NetworkInfoKind.Description, False, False).ToArray
    End Function

    ''' <summary>
    ''' Reads numbered subkeys under the Tcpip Interfaces key and compares their IPAddress value
    ''' with the adapter id list. The first value found in that list is passed to the id lookup,
    ''' which returns that adapter's description, or "" when it does not match any adapter id.
    ''' </summary>
    Public Function FindRegistryAddress() As String
        Dim vRegistryValueNamePath As String = ("SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\")
        Dim vAdapterKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(vRegistryValueNamePath)
        Dim vAdapterSubKey As RegistryKey
        Dim vAdapterId As String = ""
        ' Taken from Ethernet-type adapters only, including non-Up ones, so a value belonging to
        ' any other adapter type never counts as a match.
        Dim vInterfaceIds As List(Of String) = GetNetworkInterfaceAddresses(NetworkInfoKind.Id, True, False)

        ' Tries subkey names "0" through "100", 101 attempts in all; a name that does not exist
        ' gives Nothing and is skipped.
        For i As Integer = 0 To 100
            vAdapterSubKey = Nothing
            ' Any exception while opening or reading a key is swallowed and the loop moves to the
            ' next number; this includes the case where the Interfaces key itself could not be
            ' opened and vAdapterKey is Nothing.
            Try
                vAdapterSubKey = vAdapterKey.OpenSubKey(i.ToString)
                If vAdapterSubKey IsNot Nothing Then
                    Dim vValue As Object = vAdapterSubKey.GetValue("IPAddress")
                    ' A multi-string value arrives as String(). Each non-empty entry overwrites
                    ' vAdapterId, and the scan stops at the first entry found in the id list.
                    If TypeOf vValue Is String() Then
                        For Each vEntry As String In DirectCast(vValue, String())
                            If Not String.IsNullOrEmpty(vEntry) Then vAdapterId = vEntry
                            If vInterfaceIds.Contains(vEntry) Then Exit For
                        Next
                    Else
                        ' Any other value type is converted with CStr; a missing value leaves
                        ' vAdapterId empty, and the check below skips it.
                        vAdapterId = CStr(vValue)
                    End If
                    ' If no key ever matches, vAdapterId keeps whatever the last examined key left
                    ' in it, and the final lookup then returns "".
                    If Not String.IsNullOrEmpty(vAdapterId) Then
                        If vInterfaceIds.Contains(vAdapterId) Then
                            Exit For
                        End If
                    End If
                End If
            Catch ex As Exception
            Finally
                ' The Finally closes each opened subkey even when reading it threw.
                If vAdapterSubKey IsNot Nothing Then vAdapterSubKey.Close()
            End Try
        Next
        If vAdapterKey IsNot Nothing Then vAdapterKey.Close()
        Return GetNetworkInterfaceAddress(vAdapterId, NetworkInfoKind.Id, NetworkInfoKind.Description, True, False)
    End Function

    ''' <summary>
    ''' Enumerates an IpRangeEnumerable built from IP and CommunityString and returns each item's
    ''' ToString. Both an exception anywhere and an empty enumeration give a new empty list, so
    ''' callers never receive Nothing.
    ''' </summary>
    Public Shared Function GetDalmeBexAddresses(ByVal IP As String, ByVal CommunityString As String, Optional ByVal Gateway As String = "") As List(Of String)
        Try
            Dim ReturnList As New List(Of String)
            Dim NewWalk As New IpRangeEnumerable(IP, CommunityString)
            For Each vAddress As PFIPAddress In NewWalk
                ReturnList.Add(vAddress.ToString)
            Next
            If ReturnList IsNot Nothing Then
                If ReturnList.Count > 0 Then
                    Return ReturnList
                End If
            End If
        Catch ex As Exception
        End Try
        Return New List(Of String)
    End Function

End Class

''' <summary>
''' Public fields only, with no behaviour; nothing in this file reads or writes them.
''' </summary>
Public Class ReceiveState
    Public ClientSocket As Socket
    ''' <summary>
    ''' A VB array bound of 255 allocates 256 bytes, indices 0 to 255.
    ''' </summary>
    Public Buffer(255) As Byte
    Public ReceiveSize As Integer
    Public RemoteEndPoint As EndPoint
    Public MessageLength As Integer
    ''' <summary>
    ''' Starts False for every new instance.
    ''' </summary>
    Public IsTimedOut As Boolean = False
    Public ReceivedTime As Integer
End Class
