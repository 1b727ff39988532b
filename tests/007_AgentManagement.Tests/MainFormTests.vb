Imports System.IO
Imports System.Reflection
Imports AgentManagement
Imports DalmeBex.DCA

''' <summary>
''' Jobs of the main window, on one console started as ConsoleStartTests starts it (EULA, wizard,
''' continue unactivated) in a domain of its own; the player answers the dialogs with Yes or OK
''' and names a new profile "Branch".
''' </summary>
Public Class MainFormTests
    Implements IClassFixture(Of MainFormConsole)

    Private ReadOnly _run As MainFormRun

    Public Sub New(ByVal console As MainFormConsole)
        _run = console.Run
    End Sub

    <Fact>
    Public Sub DeletingAProfileShowsDefaultAndRemovesItFromTheFile()
        _run.DeleteProfile()
    End Sub

    <Fact>
    Public Sub DownMovesTheSelectedCommunityStringDownToTheLast()
        _run.MoveCommunityStringDown()
    End Sub

    <Fact>
    Public Sub PublicWarningShowsOnlyWhilePublicIsMissing()
        _run.WarnWithoutPublic()
    End Sub

    <Fact>
    Public Sub Snmp3FlagsFollowTheChosenProtocols()
        _run.SaveSnmp3Protocols()
    End Sub

End Class

''' <summary>The console the tests share, in a domain based where AgentManagement.exe is.</summary>
Public Class MainFormConsole
    Public ReadOnly Run As MainFormRun

    Public Sub New()
        Dim setup As New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)}
        Dim domain As AppDomain = AppDomain.CreateDomain("mainform", Nothing, setup)
        Run = CType(domain.CreateInstanceAndUnwrap(GetType(MainFormRun).Assembly.FullName, GetType(MainFormRun).FullName), MainFormRun)
        Run.Open()
    End Sub
End Class

Public Class MainFormRun
    Inherits MarshalByRefObject

    Private Shared ReadOnly ConfigFile As String = Path.Combine(AppPaths.GetDataDirectory(), DCASettings.ConfigFileName)
    Private Shared _form As MainForm

    Public Sub Open()
        ConsoleRun.Check(Sub() _form = ConsoleRun.OpenMainWindow(AddressOf PlayUser))
    End Sub

    Public Sub DeleteProfile()
        OnScanTab("tpScanGeneral", AddressOf AddAndDeleteBranch)
    End Sub

    Public Sub MoveCommunityStringDown()
        OnScanTab("tpScanAdvanced", AddressOf MoveAlphaDown)
    End Sub

    Public Sub WarnWithoutPublic()
        OnScanTab("tpScanAdvanced", AddressOf RemoveAndAddPublic)
    End Sub

    Public Sub SaveSnmp3Protocols()
        OnScanTab("tpScanAdvanced", AddressOf SaveProtocols)
    End Sub

    Private Shared Sub AddAndDeleteBranch()
        Dim profiles As ProfileControl = Find(Of ProfileControl)("pcScan")
        ConsoleRun.Find(Of Button)(profiles, "bAdd").PerformClick()
        Assert.Equal("Branch", profiles.SelectedProfile)
        Assert.Contains("Name=""Branch""", File.ReadAllText(ConfigFile))

        ' Delete asks first; the player confirms.
        ConsoleRun.Find(Of Button)(profiles, "bDelete").PerformClick()
        Assert.Equal("Default", profiles.SelectedProfile)
        Assert.Equal({"Default"}, Find(Of ComboBox)("cboProfiles").Items.Cast(Of String)().ToArray())
        Assert.Equal("Default", DCASettings.CurrentProfile)
        Assert.Null(Find(Of TreeView)("tvStatusSummary").Nodes("Profiles").Nodes("Branch"))
        Assert.DoesNotContain("Name=""Branch""", File.ReadAllText(ConfigFile))
    End Sub

    Private Shared Sub MoveAlphaDown()
        For Each community As String In {"alpha", "beta"}
            Find(Of TextBox)("txtAdvancedCommunityString").Text = community
            Find(Of Button)("bAdvancedAdd").PerformClick()
        Next
        Dim list As ListBox = Find(Of ListBox)("lstAdvancedCommunityStrings")
        Dim last As Integer = list.Items.Count - 1
        list.SelectedItem = "alpha"
        Find(Of Button)("bAdvancedDown").PerformClick()
        Assert.Equal({"beta", "alpha"}, {CStr(list.Items(last - 1)), CStr(list.Items(last))})
        Assert.Equal(last, list.SelectedIndex)
        ' The last string stays where it is.
        Find(Of Button)("bAdvancedDown").PerformClick()
        Assert.Equal("alpha", list.Items(last))
        Assert.Equal(last, list.SelectedIndex)
    End Sub

    Private Shared Sub RemoveAndAddPublic()
        Dim list As ListBox = Find(Of ListBox)("lstAdvancedCommunityStrings")
        Dim warning As Panel = Find(Of Panel)("pnlAdvancedCommunityWarn")
        Assert.Contains("public", list.Items.Cast(Of String)())
        Assert.False(warning.Visible)

        ' Remove asks first; the player confirms.
        list.SelectedItem = "public"
        Find(Of Button)("bAdvancedRemove").PerformClick()
        Assert.DoesNotContain("public", list.Items.Cast(Of String)())
        Assert.True(warning.Visible)

        ' "Add it", clicked as the link raises it.
        Dim link As LinkLabel = Find(Of LinkLabel)("lnkAdvancedCommunityFix")
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Assert.Equal(1, list.Items.Cast(Of String)().Count(Function(s) s = "public"))
        Assert.False(warning.Visible)
    End Sub

    ''' <summary>Saves each pair of hash and privacy protocols and reads the profile back from the files.</summary>
    Private Shared Sub SaveProtocols()
        Dim settings As DCASettings = DCASettings.GetInstance()
        Find(Of CheckBox)("chkAdvancedSNMP3Enabled").Checked = True
        For Each chosen As String() In {New String() {"SHA", "AES128"}, New String() {"MD5", "None"}, New String() {"None", "None"}}
            Find(Of ComboBox)("cboAdvancedSNMP3AuthProtocol").SelectedItem = chosen(0)
            Find(Of ComboBox)("cboAdvancedSNMP3PrivProtocol").SelectedItem = chosen(1)
            Find(Of ToolStrip)("tsMain").Items("tsMainSave").PerformClick()
            settings.ReadSettings(Path.Combine(AppPaths.GetDataDirectory(), "DCAService.ini"))
            Dim profile As DCASettings.Profile = settings.Profiles("Default")
            Assert.Equal(chosen(0) <> "None", profile.SNMP3Authentication)
            Assert.Equal(chosen(1) <> "None", profile.SNMP3Privacy)
            Assert.Equal(If(chosen(0) = "None", "", chosen(0)), profile.SNMP3Hash)
            Assert.Equal(If(chosen(1) = "None", "", chosen(1)), profile.SNMP3Encryption)
        Next
    End Sub

    ''' <summary>Shows the Scan tab and its page, as a user clicks them, and plays the scenario there on the form's thread.</summary>
    Private Shared Sub OnScanTab(ByVal page As String, ByVal scenario As Action)
        ConsoleRun.Check(Sub() _form.Invoke(New MethodInvoker(Sub()
                                                                  Find(Of TabControl)("tcMain").SelectedTab = Find(Of TabPage)("tpScan")
                                                                  Find(Of TabControl)("tcScan").SelectedTab = Find(Of TabPage)(page)
                                                                  scenario()
                                                              End Sub)))
    End Sub

    ''' <summary>Names a new profile "Branch", and otherwise plays the user as ConsoleStartTests does.</summary>
    Private Shared Sub PlayUser()
        Dim naming As MessageDialog3 = Application.OpenForms.OfType(Of MessageDialog3)().FirstOrDefault(Function(f) f.Visible)
        If naming IsNot Nothing Then ConsoleRun.AllControls(naming).OfType(Of TextBox)().First().Text = "Branch"
        ConsoleRun.PlayUser()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal name As String) As T
        Return ConsoleRun.Find(Of T)(_form, name)
    End Function

End Class
