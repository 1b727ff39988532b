''' <summary>
''' A viewer control that shows transmission text in a text box and, for XML content, a grid built
''' from that text on a second tab. SetWindowMode must run before the context menus are used,
''' because their expand item raises ExpandRequested when docked and ViewChanged when expanded.
''' ShowContent and DisplayContent fill the text box, set both tab titles, rebuild or clear the
''' grid, and record the content kind. Files dropped on either control are reported through
''' FileDropped. The localization members give the Translator this form's text controls and both tab
''' pages, caching each list after its first fill.
''' </summary>
Public Class FileViewer
    Implements IMainView

    Public Delegate Sub ExpandRequestedHandler()
    Public Delegate Sub FileDroppedHandler(ByVal file As IO.FileInfo)
    Public Delegate Sub ViewChangedHandler()

    Public Event ViewChanged As ViewChangedHandler
    Public Event ExpandRequested As ExpandRequestedHandler
    Public Event FileDropped As FileDroppedHandler

    Private cmsFileViewer As New System.Windows.Forms.ContextMenuStrip
    Private cmsDataGridView As New System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Only SetupFileTab binds through this shared table, while LoadCSVGridView builds a new
    ''' ScanDataTable on each call.
    ''' </summary>
    Private scanTable As New ScanDataTable

    Public ReadOnly Property TransmissionText() As String
        Get
            Return txtTransmissionFile.Text
        End Get
    End Property
    ''' <summary>
    ''' Holds Plain (0) until the first DisplayContent call, which sets it last, so it reports the
    ''' kind of the latest call even when text was appended.
    ''' </summary>
    Private _contentKind As ContentKind2
    Public ReadOnly Property ContentKind() As ContentKind2
        Get
            Return Me._contentKind
        End Get
    End Property
    ''' <summary>
    ''' Holds Docked (0) until SetWindowMode runs, so Expand_Click raises ExpandRequested by
    ''' default.
    ''' </summary>
    Private _windowMode As WindowMode
    Public Enum ContentKind2
        Plain = 0
        Xml = 1
        XmlDocument = 2
    End Enum
    Public Enum WindowMode
        Docked = 0
        Expanded = 1
    End Enum
    ''' <summary>
    ''' Each call builds both menus anew, so only the chosen mode's items appear on them. Set
    ''' this before the menus are used: Expand_Click reads the stored mode to pick which event to
    ''' raise.
    ''' </summary>
    Public Sub SetWindowMode(ByVal mode As WindowMode)
        Dim c As Translator = Translator.GetTranslator()
        Me.cmsFileViewer = New System.Windows.Forms.ContextMenuStrip
        Me.cmsDataGridView = New System.Windows.Forms.ContextMenuStrip
        Me._windowMode = mode
        Select Case mode
            Case WindowMode.Expanded
                With Me.cmsFileViewer
                    Dim item1 As ToolStripItem = .Items.Add(c.Translate("Return to main window"), Nothing, AddressOf Expand_Click)
                    Dim item2 As ToolStripItem = .Items.Add(c.Translate("Word Wrap"), Nothing, AddressOf WordWrap_Click)
                End With
                Me.txtTransmissionFile.ContextMenuStrip = Me.cmsFileViewer
                ' The grid menu gets only the expand or return item; word wrap applies to the text
                ' box alone.
                Dim item4 As ToolStripItem = Me.cmsDataGridView.Items.Add(c.Translate("Return to main window"), Nothing, AddressOf Expand_Click)
                Me.CSVDataGridView.ContextMenuStrip = Me.cmsDataGridView
            Case WindowMode.Docked
                With Me.cmsFileViewer
                    Dim item1 As ToolStripItem = .Items.Add(c.Translate("Expand to larger window"), Nothing, AddressOf Expand_Click)
                    Dim item2 As ToolStripItem = .Items.Add(c.Translate("Word Wrap"), Nothing, AddressOf WordWrap_Click)
                End With
                Me.txtTransmissionFile.ContextMenuStrip = Me.cmsFileViewer
                Dim item4 As ToolStripItem = Me.cmsDataGridView.Items.Add(c.Translate("Expand to larger window"), Nothing, AddressOf Expand_Click)
                Me.CSVDataGridView.ContextMenuStrip = Me.cmsDataGridView
        End Select
    End Sub
    ''' <summary>
    ''' Separates new content from existing text with one blank line, so "A" followed by "B" gives
    ''' "A", CRLF, CRLF, "B". Nothing is added when the box is empty.
    ''' </summary>
    Public Sub ShowContent(ByVal text As String, ByVal kind As ContentKind2)
        If Not String.IsNullOrEmpty(Me.txtTransmissionFile.Text) Then
            Me.txtTransmissionFile.AppendText(vbCrLf & vbCrLf)
        End If
        Me.DisplayContent(text, kind, True)
    End Sub
    ''' <summary>
    ''' When appending, the grid is still built from the text argument alone, not from everything in
    ''' the box.
    ''' </summary>
    Public Sub DisplayContent(ByVal text As String, ByVal kind As ContentKind2, Optional ByVal append As Boolean = False)
        If Not append Then
            Me.txtTransmissionFile.Text = text
        Else
            Me.txtTransmissionFile.AppendText(text)
        End If

        Select Case kind
            Case ContentKind2.Plain
                ' Clearing the columns keeps a grid from earlier XML content from showing beside
                ' plain text, and tab 0 is the text tab.
                Me.ClearCsvColumns()
                Me.TextTabTitle = Translator.GetTranslator().Translate("Text")
                Me.CsvTabTitle = Translator.GetTranslator().Translate("CSV (No CSV Data present)")
                Me.tcMain.SelectTab(0)
            Case ContentKind2.Xml, ContentKind2.XmlDocument
                Me.TextTabTitle = Translator.GetTranslator().Translate("XML")
                Me.CsvTabTitle = Translator.GetTranslator().Translate("CSV")
                ' The XML branch leaves the selected tab unchanged.
                Me.LoadCSVGridView(text)
        End Select
        Me._contentKind = kind
    End Sub

    Public Property WordWrapEnabled() As Boolean
        Get
            Return Me.txtTransmissionFile.WordWrap
        End Get
        Set(ByVal value As Boolean)
            Me.txtTransmissionFile.WordWrap = value
        End Set
    End Property
    Public Property TextTabTitle() As String
        Get
            Return Me.tpTextViewer.Text
        End Get
        Set(ByVal value As String)
            Me.tpTextViewer.Text = value
        End Set
    End Property
    Public Property CsvTabTitle() As String
        Get
            Return Me.tpCSVViewer.Text
        End Get
        Set(ByVal value As String)
            Me.tpCSVViewer.Text = value
        End Set
    End Property

    Private Sub LoadCSVGridView(ByVal text As String)
        Dim tmp As New ScanDataTable
        tmp.BindToGrid(text, Me.CSVDataGridView)
    End Sub

    Public Sub ClearCsvColumns()
        CSVDataGridView.Columns.Clear()
    End Sub

    ''' <summary>
    ''' Flips the same setting that WordWrapEnabled reads and writes.
    ''' </summary>
    Private Sub WordWrap_Click()
        txtTransmissionFile.WordWrap = Not txtTransmissionFile.WordWrap
    End Sub

    ''' <summary>
    ''' The same handler serves both menus; the stored mode decides whether the host is asked to
    ''' expand the view or to change it back.
    ''' </summary>
    Private Sub Expand_Click()
        Select Case Me._windowMode
            Case WindowMode.Docked
                RaiseEvent ExpandRequested()
            Case WindowMode.Expanded
                RaiseEvent ViewChanged()
        End Select
    End Sub

    ''' <summary>
    ''' Each child keeps a fixed margin from the control's size; at a height of 400 the tab control
    ''' gets 340, the text box 333 and the grid 308. bDummy is placed 6 pixels past the right edge
    ''' each time.
    ''' </summary>
    Private Sub FileViewer_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        With Me.tcMain
            .Height = Me.Height - 60
            .Width = Me.Width
            Me.bDummy.Left = Me.Width + 6
        End With
        With Me.txtTransmissionFile
            .Height = Me.Height - 67
            .Width = Me.Width - 25
            Me.bDummy.Left = Me.Width + 6
        End With
        With Me.CSVDataGridView
            .Height = Me.Height - 92
            .Width = Me.Width - 25
            Me.bDummy.Left = Me.Width + 6
        End With
    End Sub
    ''' <summary>
    ''' Both markers must be present for the text to count as XML with a grid. Otherwise the CSV tab
    ''' is removed from the tab control and the text tab is titled as a log file.
    ''' </summary>
    Private Sub SetupFileTab(ByVal sender As Object, ByVal e As EventArgs)
        If Me.txtTransmissionFile.Text.Contains("<?xml") And Me.txtTransmissionFile.Text.Contains("</Devices>") Then
            Me.scanTable.BindToGrid(Me.txtTransmissionFile.Text, Me.CSVDataGridView)
            Me.tpTextViewer.Text = Translator.GetTranslator().Translate("XML File")
        Else
            Me.tcMain.TabPages.Remove(Me.tpCSVViewer)
            Me.tpTextViewer.Text = Translator.GetTranslator().Translate("Log File")
        End If
    End Sub

    ''' <summary>
    ''' The Copy effect is offered only for file-drop data. Any other data gets None, so DragDrop
    ''' runs only for files.
    ''' </summary>
    Private Sub txtTransmissionFile_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtTransmissionFile.DragEnter, CSVDataGridView.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub txtTransmissionFile_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtTransmissionFile.DragDrop, CSVDataGridView.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
            If Not files Is Nothing Then
                ' Only the first dropped path is reported; the other paths are ignored.
                RaiseEvent FileDropped(New IO.FileInfo(files(0)))
            End If
        End If
    End Sub
    Public Function GetControlCache() As List(Of Object) Implements IMainView.GetLocalizableControls
        ' A Static local lives for the whole instance, so after the first successful fill every
        ' later call returns the same list. If GetTextControls yields nothing, the list stays
        ' empty and the next call tries to fill it again.
        Static controlCache As New List(Of Object)
        If controlCache IsNot Nothing Then
            If controlCache.Count > 0 Then
                Return controlCache
            End If
        End If
        With controlCache
            For Each obj As Object In Translator.GetTextControls(Me)
                .Add(obj)
            Next
        End With
        If controlCache Is Nothing Then controlCache = New List(Of Object)
        Return controlCache
    End Function
    Public Function GetTabPageCache() As List(Of Object) Implements IMainView.GetExtraLocalizable
        ' Filled once with the CSV tab page and then the text tab page; later calls return that
        ' same list.
        Static tabPageCache As New List(Of Object)
        If tabPageCache IsNot Nothing Then
            If tabPageCache.Count > 0 Then
                Return tabPageCache
            End If
        End If
        With tabPageCache
            .Add(Me.tpCSVViewer)
            .Add(Me.tpTextViewer)
        End With
        If tabPageCache Is Nothing Then tabPageCache = New List(Of Object)
        Return tabPageCache
    End Function
    ''' <summary>
    ''' Passes the translator a fresh scan of text controls along with the form name and both cached
    ''' lists.
    ''' </summary>
    Public Sub PersistState() Implements IMainView.ApplyLocalization
        Dim tr As Translator = Translator.GetTranslator()
        Dim controls As List(Of Object) = Translator.GetTextControls(Me)
        tr.ApplyTranslations(controls, Me.Name, Me.GetControlCache(), Me.GetTabPageCache())
    End Sub
    Public Sub ApplyState(ByVal TI As Object, ByVal Ver As String, Optional add2DictOfZero As Boolean = True) Implements IMainView.SetLocalizedText

    End Sub

End Class
