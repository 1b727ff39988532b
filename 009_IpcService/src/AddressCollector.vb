Imports System.Net

''' <summary>The addresses that sent SNMP traps; the next scan takes them in.</summary>
Public Class AddressCollector

    Private Shared ReadOnly _addresses As New List(Of IPAddress)

    Public Sub AddAddress(ByVal address As IPAddress)
        SyncLock _addresses
            If Not _addresses.Contains(address) Then _addresses.Add(address)
        End SyncLock
    End Sub

    ''' <summary>Returns the collected addresses and forgets them.</summary>
    Public Shared Function TakeAddresses() As List(Of IPAddress)
        SyncLock _addresses
            Dim taken As New List(Of IPAddress)(_addresses)
            _addresses.Clear()
            Return taken
        End SyncLock
    End Function

End Class
