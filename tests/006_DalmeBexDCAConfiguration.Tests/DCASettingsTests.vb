Imports System.IO
Imports DalmeBex.DCA

Public Class DCASettingsTests

    ''' <summary>Settings committed to DCAService.ini and PrinterDCA.pfc read back the same.</summary>
    <Fact>
    Public Sub CommitThenReadRoundTrip()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dcasettings" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim ini As String = dir & "\DCAService.ini"
        Dim s As DCASettings = DCASettings.GetInstance()
        s.ReadSettings(ini)
        s.WebServiceURL = "http://127.0.0.1:8080/PFE_WS/Main.asmx"
        s.EncryptionKey = "key1"
        s.DCAActivationState = DCASettings.ActivationState.Skipped
        DCASettings.AddProfile("Night")
        s.Profiles("Night").MainIPList = New List(Of String) From {"10.0.0.1-10.0.0.9"}
        s.Profiles("Night").CommunityStrings = {"public", "private"}
        s.Profiles("Night").ScanInterval = 15
        Assert.True(DCASettings.ChangesMade())
        Assert.True(DCASettings.Commit())
        Assert.False(DCASettings.ChangesMade())
        Assert.True(File.Exists(Path.Combine(dir, "PrinterDCA.pfc")))

        DCASettings.ClearSettings()
        Assert.Equal("", s.WebServiceURL)
        s.ReadSettings(ini)
        Assert.Equal("http://127.0.0.1:8080/PFE_WS/Main.asmx", s.WebServiceURL)
        Assert.Equal("key1", s.EncryptionKey)
        Assert.Equal(DCASettings.ActivationState.Skipped, s.DCAActivationState)
        Assert.Equal({"Default", "Night"}, DCASettings.ProfileNameList().ToArray())
        Assert.Equal({"10.0.0.1-10.0.0.9"}, s.Profiles("Night").MainIPList.ToArray())
        Assert.Equal({"public", "private"}, s.Profiles("Night").CommunityStrings)
        Assert.Equal(15, s.Profiles("Night").ScanInterval)

        DCASettings.WriteSingleXMLValue("CultureCode", "de-DE", "")
        DCASettings.WriteSingleXMLValue("ScanInterval", "30", "Night")
        Assert.Equal("de-DE", DCASettings.ReadSingleXMLValue("CultureCode"))
        Assert.Equal(30, s.Profiles("Night").ScanInterval)
        Assert.True(DCASettings.Commit())
        Assert.Equal("de-DE", DCASettings.ReadSingleXMLValue("CultureCode"))
        Assert.Equal("30", DCASettings.ReadSingleXMLValue("ScanInterval", "Night"))

        Dim encrypted As String = s.GetEncryptedConfig()
        s.Profiles("Night").ScanInterval = 99
        Assert.True(s.ImportEncryptedConfig(encrypted))
        Assert.Equal(30, s.Profiles("Night").ScanInterval)
        Assert.False(s.ImportEncryptedConfig(""))
        Directory.Delete(dir, True)
    End Sub

End Class
