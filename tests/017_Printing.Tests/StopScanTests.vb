Imports System.Threading
Imports DalmeBex.DCA.ScanEngine.Network

''' <summary>
''' Stopping a scan of the printer stand-in (stubs/snmpd, 127.0.0.1:16161) while addresses are
''' still queued on the pool.
''' </summary>
Public Class StopScanTests

    Shared Sub New()
        Hashing.SnmpAgentClient.SnmpPort = 16161
    End Sub

    ''' <summary>
    ''' StopScan raises ScanComplete at once; the scan's own thread raises it again when it has
    ''' stopped waiting, also for the items that were cancelled before they ran.
    ''' </summary>
    <Fact>
    Public Sub StopScan_WithAddressesStillQueued_EndsTheScan()
        Dim completions As Integer = 0
        Dim started As New ManualResetEvent(False)
        Dim release As New ManualResetEvent(False)
        Using scan As New cls_ScanController(Enumerable.Repeat("127.0.0.1", 200).ToArray(), 2000, 20, New String() {"public"}, False, 1, False, 2000, False, "", False, "", False, "", "", "", "")
            ' Each item waits here until the scan is stopped, so the later ones stay queued.
            AddHandler scan.Scan_ItemStarted, Sub(ip)
                                                  started.Set()
                                                  release.WaitOne()
                                              End Sub
            AddHandler scan.ScanComplete, Sub() Interlocked.Increment(completions)
            scan.StartScan()
            Assert.True(started.WaitOne(60000))
            scan.StopScan()
            release.Set()
            For wait As Integer = 1 To 300
                If Thread.VolatileRead(completions) >= 2 Then Exit For
                Thread.Sleep(100)
            Next
        End Using
        Assert.Equal(2, Thread.VolatileRead(completions))
    End Sub

End Class
