Imports System.Net.NetworkInformation
Imports System.Net.Sockets

''' <summary>
''' Reads the text records DNS holds for a name, asking the DNS servers of the machine's adapters
''' in turn until one answers. ServiceLocator takes service addresses from them.
''' </summary>
Public Class ServiceListing

    Public Shared Function GetRecords(ByVal name As String, ByVal timeout As Integer) As List(Of String)
        Dim records As New List(Of String)
        For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            For Each server As Net.IPAddress In adapter.GetIPProperties().DnsAddresses
                If server.AddressFamily <> AddressFamily.InterNetwork Then Continue For
                Try
                    Dim query As New App.DnsQuery() With {.TimeoutMilliseconds = timeout}
                    ' Code16 asks for text records of the internet class (Code1).
                    Dim response As App.DnsResponse = query.SendQuery(server.ToString(), name, App.MessageType.Code16, App.StatusCode.Code1, ProtocolType.Udp)
                    For Each answer As App.IPacket In response.Answers
                        If TypeOf answer Is App.NamePacket Then records.Add(CType(answer, App.NamePacket).Name)
                    Next
                    Return records
                Catch ex As Exception
                    ' This server gave no answer; the next one is asked.
                End Try
            Next
        Next
        Return records
    End Function

End Class
