' Hosts a FileViewer control in its expanded mode inside a standalone window, which closes when
' the viewer raises ViewChanged. The constructor loads the file and sets the mode, and Load
' applies the icon, a translated title and a minimum size. m_isClosing is True from FormClosing
' until the next Shown, and the IMainView members hand the viewer control to the Localizer.
Public Partial Class FileViewerForm
    Implements IMainView
    Private m_isClosing As Boolean

    Public Sub New(ByVal filePath As String, ByVal kind As FileViewer.ContentKind2, ByVal expanded As Boolean)
        Me.InitializeComponent()

        fvExpanded.DisplayContent(filePath, kind, False)
        fvExpanded.SetWindowMode(FileViewer.WindowMode.Expanded)
    End Sub

    Public ReadOnly Property IsClosing() As Boolean
        Get
            Return m_isClosing
        End Get
    End Property

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        m_isClosing = True
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Icon = DalmeBex.DCA.GUI.ResourceLoader.getIcon("toolbox.ico")

        Me.Text = "{0} - File Viewer"
        ' Text is first set to the default pattern so that the lookup key becomes Name & "_" &
        ' pattern, for example FileViewerForm_{0} - File Viewer, and {0} is then filled with the
        ' branding name.
        Me.Text = Localizer.GetTranslator().TranslateKey(Me.Name & "_" & Me.Text, "{0} - File Viewer", _
         DalmeBex.DCA.GUI.DCABranding.GetInstance().DCAName)
        Me.MinimumSize = New Point(317, 219)
    End Sub

    Private Sub frmTransmissionViewer_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        m_isClosing = False
    End Sub

    Private Sub fv_TitleBarClicked() Handles fvExpanded.ViewChanged
        Me.Close()
    End Sub

    Public Sub ShowFile(ByVal filePath As String, ByVal kind As FileViewer.ContentKind2)
        fvExpanded.ShowContent(filePath, kind)
    End Sub

    Public Sub LoadFile(ByVal filePath As String, ByVal kind As FileViewer.ContentKind2)
        fvExpanded.DisplayContent(filePath, kind, False)
    End Sub

    Public Function GetControls() As System.Collections.Generic.List(Of Object) Implements IMainView.GetLocalizableControls
        ' A Static local in an instance method, so each form keeps one list; the first call fills
        ' it and later calls return that same list.
        Static cachedControls As New System.Collections.Generic.List(Of Object)

        If cachedControls.Count > 0 Then Return cachedControls

        cachedControls.Add(fvExpanded)

        Return cachedControls
    End Function
    Public Function CreateEmptyList() As System.Collections.Generic.List(Of Object) Implements IMainView.GetExtraLocalizable
        Return New System.Collections.Generic.List(Of Object)
    End Function

    Public Sub ExportFileView() Implements IMainView.ApplyLocalization
        ' Any exception from localization is discarded, so this method does not throw.
        Try
            Dim lang As Localizer = Localizer.GetTranslator()
            Dim entries As New System.Collections.Generic.List(Of Object)
            lang.PersistControls(entries, Me.Name, GetControls(), CreateEmptyList())
        Catch
        End Try
    End Sub

    Public Sub ShowNotice(ByVal sender As Object, ByVal message As String, Optional ByVal showDialog As Boolean = True) Implements IMainView.SetLocalizedText

    End Sub


End Class
