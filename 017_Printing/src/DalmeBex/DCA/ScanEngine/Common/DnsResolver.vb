Imports System.Net

Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>Looks up the host name of an address.</summary>
    Public Class DnsResolver
        ''' <summary>The name DNS gives for the address, or fallback when it gives none.</summary>
        Public Function LookupName(ByVal address As String, ByVal fallback As String) As String
            Try
                Dim name As String = Dns.GetHostEntry(address).HostName
                If Not String.IsNullOrEmpty(name) AndAlso name <> address Then Return name
            Catch
            End Try
            Return fallback
        End Function
    End Class
End Namespace
