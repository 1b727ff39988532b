' Declares the designer-side half of a partial Windows Forms window that implements IMainView and
' shows agents in an AgentListView with columns for IP address, status, host name, description,
' framework and messages. The constructor runs InitializeComponent first, so the designer controls
' exist before the context menu is built and attached to lvData and before the profile combo box
' is filled. The active and selected profile both start at the current profile from DCASettings.
' Dispose releases the component container before handing off to the base form.
Imports DalmeBex.Common.Net
Imports DalmeBex.Common.Utility
Imports DalmeBex.DCA.GUI.GUIImages
Imports DalmeBex.DCA.Local.Installation.MSIInstall
Imports DalmeBex.DCA.Local.Communications.TCP.TCPCommands
Imports DalmeBex.DCA.Local.Installation
Imports DalmeBex.DCA.Local.Scanning
Imports DalmeBex.DCA.Local.General.LocalHelpers
Imports DalmeBex.DCA.Common
Imports DalmeBex.DCA.Common.Utility
Imports DalmeBex.DCA.Common.DCAGeneral
Imports DalmeBex.DCA.Common.Objects
Imports DalmeBex.DCA.Common.Scanning
Imports DalmeBex.DCA.Common.Transmission
Imports DalmeBex.DCA.Common.General.SnmpCommon

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AgentManagementForm
    Inherits System.Windows.Forms.Form
    Implements IMainView

    Private _components As System.ComponentModel.IContainer

    Friend WithEvents tsCheckLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents AllLinkLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents NoneLinkLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents InstalledLinkLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents NotInstalledLinkLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lvData As AgentListView
    Friend WithEvents chIPAddress As System.Windows.Forms.ColumnHeader
    Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents chHostname As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents chFramework As System.Windows.Forms.ColumnHeader
    Friend WithEvents chMessages As System.Windows.Forms.ColumnHeader
    Friend WithEvents tsBottomCurrentMSILabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsBottomCurrentMSI As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsBottomSpecify As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsBottomDefault As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsBottomSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsBottomPerform As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsBottomInstall As System.Windows.Forms.ToolStripButton

#Region " Class Members "

#Region " Lists "

    Private _progressLock As New Object
    Private _installLock As New Object
    Private _listLock As New Object

#End Region


    ''' <summary>
    ''' Declared WithEvents so its events can be bound with Handles clauses; the engine instance is
    ''' created together with the form.
    ''' </summary>
    Private WithEvents engine As New AgentEngine
    Private _completedCount As Integer = 0

    Private _userName As String
    Private _password As String
    Private _domain As String
    Private _imageSet As DalmeBex.DCA.GUI.GUIImages.ImageSet = DalmeBex.DCA.GUI.GUIImages.Images
    Private _contextMenu As ContextMenuStrip
    Private _sortColumn As Integer
    Private _maxThreads As Integer
    ''' <summary>
    ''' The viewer is created with the form, starting with an empty path and plain content.
    ''' </summary>
    Private _logForm As FileViewerForm = New FileViewerForm("", FileViewer.ContentKind2.Plain, True)
    Private _itemCache As List(Of ListViewItem)
    Private _refreshTimer As System.Windows.Forms.Timer

    Private _profileSettingsMap As Dictionary(Of String, KeyValuePair(Of String, String)) = New Dictionary(Of String, KeyValuePair(Of String, String))
    Private _activeProfile As String
    Private _selectedProfile As String
    Private _installerPath As String
    Private _allowEdit As Boolean
    Private _cancelRequested As Boolean
    Private _deviceXmlParts As List(Of String)

#End Region

    Private Shared Log As New AppLogger("PrinterDCA.LocalAgentManagement", "_Default")

    Friend Sub New()
        InitializeComponent()
        ' Order matters here: the next line assigns _contextMenu to lvData, so the menu has to be
        ' built first.
        BuildContextMenu()
        lvData.ContextMenuStrip = _contextMenu

        _activeProfile = DalmeBex.DCA.DCASettings.CurrentProfile
        _selectedProfile = DalmeBex.DCA.DCASettings.CurrentProfile

        For Each profileName As String In DalmeBex.DCA.DCASettings.ProfileNameList
            ' The Contains check makes each profile name appear once in the combo box, even if
            ' ProfileNameList repeats a name or the designer already added it.
            If Not cboProfiles.Items.Contains(profileName) Then
                cboProfiles.Items.Add(profileName)
            End If
        Next
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The component container is disposed only on an explicit Dispose call; when disposing
            ' is False, as on the finalizer path, it is left alone.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is still disposed if disposing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
