Imports System.IO
Imports DalmeBex.Common.Communication.Semaphore
Imports Utilities

Public Class SemaphoreStorageTests

    ''' <summary>
    ''' Stands in for this machine's identity: the fingerprint's own hashing needs the absent
    ''' string table, so the test seeds the key pair the store encrypts with.
    ''' </summary>
    Private Class MachineKey
        Inherits HardwareFingerprint
        Shared Sub Seed()
            CachedSerialHash = "A1B2C3D4E5F60718293A4B5C6D7E8F90"
            CachedReversedSerialHash = "09F8E7D6C5B4A3928170F6E5D4C3B2A1"
        End Sub
    End Class

    ''' <summary>A command added to the store is on disk, encrypted, and a new store reads it back with its data.</summary>
    <Fact>
    Public Sub StoredCommandsSurviveReload()
        MachineKey.Seed()
        SemaphoreDataStorage.FileName = "semaphore-test-" & Guid.NewGuid().ToString("N") & ".dat"
        Try
            Dim store As New SemaphoreDataStorage()
            Dim command As New SemaphoreCommandMIBWriteData() With {.TypeID = SemaphoreCommandTypeEnum.MIBWrite, .OID = "1.3.6.1.2.1.1.5.0", .Value = "lab"}
            command.IPAddress = Net.IPAddress.Loopback
            store.AddReceived(command)
            Assert.DoesNotContain("1.3.6.1.2.1.1.5.0", File.ReadAllText(SemaphoreDataStorage.FullFileName.Replace("\", "/")))

            Dim reloaded As New SemaphoreDataStorage()
            Dim read As SemaphoreCommandMIBWriteData = Assert.IsType(Of SemaphoreCommandMIBWriteData)(reloaded.Received(command.Id))
            Assert.Equal("1.3.6.1.2.1.1.5.0", read.OID)
            Assert.Equal(Net.IPAddress.Loopback, read.IPAddress)
            Assert.Equal(SemaphoreCommandStatusEnum.Received, read.StatusID)
            Assert.True(reloaded.AllCommands.ContainsKey(command.Id))

            reloaded.RemoveReceived(read)
            Assert.Empty(New SemaphoreDataStorage().Received)
        Finally
            File.Delete(SemaphoreDataStorage.FullFileName.Replace("\", "/"))
        End Try
    End Sub

End Class
