Imports System.Net.NetworkInformation

Namespace DalmeBex.DCA.Transmission

    ''' <summary>
    ''' The sending host, at the head of each scan file. With MaskHostPrivateInfo the machine's
    ''' name and addresses are left out.
    ''' </summary>
    <Serializable()> Public Class HostInfo
        Public ServerURL As String
        Public MachineName As String
        Public IPAddresses As String()
        Public OSVersion As String
        Public DCABaseVersion As String
        Public DCAEngineVersion As String
        Public DiscoveredEndpoints As String()

        Public Sub New()
        End Sub

        Public Sub New(ByVal serverUrl As String, ByVal maskHostPrivateInfo As Boolean)
            Me.ServerURL = serverUrl
            OSVersion = Environment.OSVersion.ToString()
            If Not maskHostPrivateInfo Then
                MachineName = Environment.MachineName
                IPAddresses = (From nic In NetworkInterface.GetAllNetworkInterfaces()
                               From address In nic.GetIPProperties().UnicastAddresses
                               Select text = address.Address.ToString()).ToArray()
            End If
        End Sub
    End Class

End Namespace
