Imports System.IO
Imports System.Threading
Imports AgentManagement
Imports DalmeBex.DCA

Public Class AgentManagementFormTests

    ''' <summary>
    ''' The Local Agent window's Scan All over a profile whose list holds a range and an exclusion:
    ''' each address of the range but the excluded one is asked and listed in a row of its own.
    ''' </summary>
    <Fact>
    Public Sub ScanAllSpellsOutTheRange()
        Dim pfc As String = Path.Combine(AppPaths.GetDataDirectory(), DCASettings.ConfigFileName)
        File.WriteAllText(pfc, "<DCASettings><Profiles><Profile Name=""Default""><MainIPList><Item>127.0.0.1-127.0.0.3</Item><Item>(127.0.0.2)</Item></MainIPList>" &
                               "<LocalAgentTimeout>200</LocalAgentTimeout></Profile></Profiles></DCASettings>")
        Dim rows As New List(Of String)
        Dim ui As New Thread(Sub()
                                 Dim form As Form = CType(Activator.CreateInstance(GetType(AgentManagementForm), True), Form)
                                 Dim scanAll As ToolStripItem = form.Controls.OfType(Of ToolStrip)().Select(Function(s) s.Items("tsTopScanAll")).First(Function(i) i IsNot Nothing)
                                 Dim clicked As Boolean
                                 Dim driver As New Windows.Forms.Timer With {.Interval = 200}
                                 AddHandler driver.Tick, Sub()
                                                             If Not clicked Then
                                                                 clicked = True
                                                                 scanAll.PerformClick()
                                                             ElseIf scanAll.Enabled Then
                                                                 rows.AddRange(CType(form.Controls.Find("lvData", True)(0), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                                                 form.Close()
                                                             End If
                                                         End Sub
                                 driver.Start()
                                 Application.Run(form)
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Dim finished As Boolean = ui.Join(TimeSpan.FromMinutes(1))
        File.Delete(pfc)
        Assert.True(finished)
        Assert.Equal({"127.0.0.1", "127.0.0.3"}, rows.OrderBy(Function(r) r))
    End Sub

End Class
