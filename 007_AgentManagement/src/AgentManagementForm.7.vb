' Keeps the agent list's columns from being narrowed below fixed per-column minimums and supplies
' the comparers, list item and list view types behind that list. A row is an AgentListItem built
' around an AgentScanner.AgentInfo, and setting its entry, hostname, device or framework result
' rewrites its hostname, product and framework cells and recolours the framework cell. The small
' handlers in the middle take untyped sender, item or value arguments, cast them, and forward to
' the form's own routines. The sorters compare one column's text, and NameColumnSorter pads dotted
' quads so that addresses sort numerically. AgentListView keeps four item lists, but only the
' queued list is filled and returned.
Option Explicit On

Partial Public Class AgentManagementForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


#End Region

#Region " Sorting Routines "

    ''' <summary>
    ''' Runs after each resize. A column dragged narrower than its GetColumnWidth minimum snaps
    ''' back, so dragging column 2 to 150 resets it to 230. Setting Width here raises this event
    ''' again, but the width then equals the minimum, so the second pass changes nothing.
    ''' </summary>
    Private Sub OnColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles lvData.ColumnWidthChanged
        ' The extra parentheses make the argument an expression, so the ByRef parameter receives a
        ' temporary value rather than the event property.
        Dim lMinWidth As Int32 = GetColumnWidth((e.ColumnIndex))
        If lvData.Columns(e.ColumnIndex).Width < lMinWidth Then
            lvData.Columns(e.ColumnIndex).Width = lMinWidth
            lvData.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Minimum widths for columns 0 to 5. Any other index returns 0, which acts as no minimum
    ''' because no width is below zero. The ByRef parameter is only read.
    ''' </summary>
    Private Function GetColumnWidth(ByRef lColumnIndex As Int32) As Int32
        Select Case lColumnIndex
            Case 0
                GetColumnWidth = 100
            Case 1
                GetColumnWidth = 120
            Case 2
                GetColumnWidth = 230
            Case 3
                GetColumnWidth = 125
            Case 4
                GetColumnWidth = 175
            Case 5
                GetColumnWidth = 105
            Case Else
                GetColumnWidth = 0
        End Select
    End Function

#End Region

    ''' <summary>
    ''' The click handlers ignore sender and event arguments and only forward to the matching action
    ''' on the selected devices.
    ''' </summary>
    Private Sub OnInstallClick(ByVal sender As Object, ByVal e As EventArgs)
        InstallSelectedDevices()
    End Sub

    Private Sub OnUninstallClick(ByVal sender As Object, ByVal e As EventArgs)
        UninstallSelectedDevices()
    End Sub

    Private Sub OnRescanClick(ByVal sender As Object, ByVal e As EventArgs)
        RescanSelectedDevices()
    End Sub

    Private Sub OnGetDataClick(ByVal sender As Object, ByVal e As EventArgs)
        GetDataForSelectedDevices()
    End Sub

    Private Sub OnConfigureClick(ByVal sender As Object, ByVal e As EventArgs)
        ConfigureSelectedDevices()
    End Sub

    Private Sub OnGetLogFilesClick(ByVal sender As Object, ByVal e As EventArgs)
        GetLogOfSelectedDevice()
    End Sub

    ''' <summary>
    ''' The item arrives untyped; the CType throws InvalidCastException if it is not a
    ''' PushInstallService.ComponentSelection.
    ''' </summary>
    Private Sub RunPushInstall(ByVal item As Object)
        StartPushInstall(CType(item, PushInstallService.ComponentSelection))
    End Sub

    Private Sub RunCredentialValidation()
        Dim bValid As Boolean = ValidateCredentials()
    End Sub

    Private Sub CallUpdateHostnameProgress(ByVal name As String, ByVal value As Object)
        UpdateHostnameProgress(name, CStr(value))
    End Sub

    ''' <summary>
    ''' The name argument is accepted so the signature matches the other name-based callbacks, but
    ''' it is not passed on.
    ''' </summary>
    Private Sub CallShowResolvingDescription(ByVal name As String)
        ShowResolvingDescription()
    End Sub

    Private Sub CallUpdateDeviceDetails(ByVal name As String, ByVal value As Object)
        UpdateDeviceDetails(name, CType(value, DeviceDetails))
    End Sub

    Private Sub CallShowResolvingFramework(ByVal name As String)
        ShowResolvingFramework()
    End Sub

    Private Sub CallReportProgress(ByVal name As String, ByVal value As Object)
        ReportProgress(name, CType(value, FrameworkInfo))
    End Sub

    Private Sub CallShowResolvingHosts(ByVal name As String)
        ShowResolvingHosts()
    End Sub

    ''' <summary>
    ''' The status arrives as an Integer. CType to an enum does not check the range, so an undefined
    ''' number reaches UpdateListItem unchanged.
    ''' </summary>
    Private Sub CallUpdateListItem(ByVal status As Integer, ByVal name As String, ByVal value As Object)
        UpdateListItem(CType(status, AgentStatus), name, value)
    End Sub

#Region " Sorting Classes "

    ''' <summary>
    ''' Holds the column and direction that every sorter uses, defaulting to column 0 ascending. A
    ''' sorter reads the subitem at ColumnIndex of both items, so that cell must exist in each row
    ''' or the comparison throws.
    ''' </summary>
    Private MustInherit Class ColumnSorterBase
        Implements IComparer

        Public ColumnIndex As Integer = 0
        Public SortOrder As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Public MustOverride Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Public Sub New()
        End Sub

        Public Sub New(ByVal colSort As Integer, ByVal order As System.Windows.Forms.SortOrder)
            ColumnIndex = colSort
            SortOrder = order
        End Sub

    End Class

    Private Class NameColumnSorter
        Inherits ColumnSorterBase

        Public Sub New()
        End Sub
        Public Sub New(ByVal colSort As Integer, ByVal order As System.Windows.Forms.SortOrder)
            MyBase.New(colSort, order)
        End Sub

        Public Overrides Function Compare(ByVal x As Object, ByVal y As Object) As Integer
            ' Both cells are normalised before a culture-sensitive String.Compare, so address-like
            ' text compares on its padded form.
            Dim iCompRes As Integer = String.Compare(NormalizeVersion(CType(x, ListViewItem).SubItems(ColumnIndex).Text), NormalizeVersion(CType(y, ListViewItem).SubItems(ColumnIndex).Text))
            ' Negating the result reverses the order for Descending; SortOrder.None sorts like
            ' Ascending.
            If SortOrder = System.Windows.Forms.SortOrder.Descending Then iCompRes *= -1
            Return iCompRes
        End Function

        Private Function NormalizeVersion(ByVal sIP As String) As String
            Dim result As String
            Try

                Dim sIPParts() As String = sIP.Split("."c)
                Dim sIPSortstring As String = ""
                If sIPParts.Length <> 4 Then
                    Return sIP
                End If
                For Each sPart As String In sIPParts
                    If IsNumeric(sPart) Then
                        ' Val yields a Double, and the ranges are tested in order. A negative part
                        ' such as "-1" falls into the first case and becomes "00-1".
                        Select Case Val(sPart)
                            Case Is <= 9
                                sIPSortstring &= IIf(sIPSortstring <> "", ".", "") & "00" & Val(sPart)
                            Case Is <= 99
                                sIPSortstring &= IIf(sIPSortstring <> "", ".", "") & "0" & Val(sPart)
                            Case Is <= 255
                                sIPSortstring &= IIf(sIPSortstring <> "", ".", "") & Val(sPart)
                            Case Else
                                Return sIP
                        End Select
                    Else
                        Return sIP
                    End If
                Next
                result = sIPSortstring
            Catch
                result = sIP
            End Try

            Return result
        End Function

    End Class

    Private Class GeneralColumnSorter
        Inherits ColumnSorterBase

        Public Sub New()
        End Sub
        Public Sub New(ByVal colSort As Integer, ByVal order As System.Windows.Forms.SortOrder)
            MyBase.New(colSort, order)
        End Sub

        Public Overrides Function Compare(ByVal x As Object, ByVal y As Object) As Integer
            ' Plain culture-sensitive text comparison, so numbers compare character by character:
            ' "10" sorts before "9".
            Dim iCompRes As Integer = String.Compare(CType(x, ListViewItem).SubItems(ColumnIndex).Text, CType(y, ListViewItem).SubItems(ColumnIndex).Text)
            If SortOrder = System.Windows.Forms.SortOrder.Descending Then iCompRes *= -1
            Return iCompRes
        End Function

    End Class

#End Region

    ''' <summary>
    ''' A six-cell row: 0 request text, 1 and 2 free text, 3 hostname, 4 product, 5 framework. Cells
    ''' 0 and 3 to 5 are derived from the wrapped AgentInfo.
    ''' </summary>
    Public Class AgentListItem
        Inherits ListViewItem

        ''' <summary>
        ''' Starts with an empty AgentInfo so the getters have an object to read even when a
        ''' constructor without a device is used.
        ''' </summary>
        Private _componentEntry As AgentScanner.AgentInfo = New AgentScanner.AgentInfo()

        Public Sub New()

        End Sub

        Public Sub New(ByVal device As AgentScanner.AgentInfo)
            ' Creates all six cells up front because RefreshItem writes indexes 3 to 5. Setting
            ' Name to the request text makes the row findable by key in the list's Items
            ' collection.
            MyBase.New(New String() {device.RequestText, "", "", "", "", ""})
            Name = device.RequestText
            Me._componentEntry = device
            RefreshItem()
        End Sub

        Public Sub New(ByVal Text As String)
            MyBase.New(Text)

        End Sub

        ''' <summary>
        ''' Cells come straight from the list. With fewer than six, a later RefreshItem throws, and
        ''' the property setters swallow that.
        ''' </summary>
        Public Sub New(ByVal items As List(Of String))
            MyBase.New(items.ToArray())

        End Sub

        Public Property Entry() As AgentScanner.AgentInfo
            Get
                Return _componentEntry
            End Get
            Set(ByVal value As AgentScanner.AgentInfo)
                ' The value is stored before the refresh, so if RefreshItem throws, the entry
                ' keeps the new value while the cells may be only partly updated.
                Try
                    _componentEntry = value
                    RefreshItem()
                Catch
                End Try
            End Set
        End Property

        Public Property Hostname() As String
            Get
                Return _componentEntry.Hostname2
            End Get
            Set(ByVal value As String)
                Try
                    _componentEntry.Hostname2 = value
                    RefreshItem()
                Catch
                End Try
            End Set
        End Property

        Public Property SecondaryText() As String
            Get
                Try
                    If SubItems IsNot Nothing Then
                        ' The test is Count > 0 but the read is index 1; with fewer than two cells
                        ' the read throws and the Catch falls through to return "".
                        Select Case SubItems.Count > 0
                            Case True
                                Return SubItems(1).Text
                        End Select
                    End If
                Catch
                End Try

                Return ""
            End Get
            Set(ByVal value As String)
                Try
                    SubItems(1).Text = value
                Catch
                End Try
            End Set
        End Property

        Public Property TertiaryText() As String
            Get
                Try
                    If SubItems IsNot Nothing Then
                        Select Case SubItems.Count > 0
                            Case True
                                Return SubItems(2).Text
                        End Select
                    End If
                Catch
                End Try

                Return ""
            End Get
            Set(ByVal value As String)
                Try
                    SubItems(2).Text = value
                Catch
                End Try
            End Set
        End Property

        Public Property Product() As DeviceDetails
            Get
                Return _componentEntry.Device
            End Get
            Set(ByVal value As DeviceDetails)
                Try
                    _componentEntry.Device = value
                    RefreshItem()
                Catch
                End Try
            End Set
        End Property

        Public ReadOnly Property ProductDisplay() As String
            Get
                Return GetProductName(_componentEntry.Device)
            End Get
        End Property

        ''' <summary>
        ''' With no device the result is the translated "Unknown". Otherwise a computer name wins,
        ''' shown alone or through the "{0} version {1}" template when details exist. An unreachable
        ''' device shows its details, and a reachable one shows its status text, with "windows" in
        ''' any case mapped to "Microsoft Windows". Any exception also yields "Unknown".
        ''' </summary>
        Private Function GetProductName(ByVal scannerInfo As DeviceDetails) As String
            Dim sResult As String = Translator.GetTranslator().Translate("Unknown")
            Try
                Select Case scannerInfo Is Nothing
                    Case True
                        Return sResult
                End Select
                With scannerInfo
                    If Not String.IsNullOrEmpty(.ComputerName) Then
                        If String.IsNullOrEmpty(.Details) Then
                            sResult = .ComputerName
                        Else
                            sResult = Translator.GetTranslator().Translate("{0} version {1}", .ComputerName, .Details)
                        End If
                    ElseIf Not .IsReachable Then
                        sResult = CStr(IIf(String.IsNullOrEmpty(.Details), "", .Details))
                    Else
                        sResult = CStr(IIf(String.IsNullOrEmpty(
                                           .StatusText), "",
                                           .StatusText))
                        If sResult.ToUpper.Equals("WINDOWS") Then
                            sResult = Translator.GetTranslator().Translate("Microsoft Windows")
                        End If
                    End If
                End With
            Catch
                sResult = Translator.GetTranslator().Translate("Unknown")
            End Try
            Return sResult
        End Function

        Public Property FrameworkInfo() As FrameworkInfo
            Get
                Return _componentEntry.Result
            End Get
            Set(ByVal value As FrameworkInfo)
                Try
                    _componentEntry.Result = value
                    RefreshItem()
                Catch
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Version -1 or a missing latest entry keeps "Unknown", and 0 gives "Not Installed". Other
        ''' versions print as ".NET" plus the version, with " SP n" only when the service pack is
        ''' above 0, so version 4 with service pack 0 gives ".NET 4". GetLatest runs outside the
        ''' Try, so an exception there reaches the caller.
        ''' </summary>
        Public ReadOnly Property FrameworkDisplay() As String
            Get
                Dim oTranslator As Translator = Translator.GetTranslator()
                Dim sResult As String = oTranslator.Translate("Unknown")
                If FrameworkInfo IsNot Nothing Then
                    Dim dn = FrameworkInfo.Versions.GetLatest()
                    Try
                        If dn Is Nothing OrElse dn Is Nothing Then
                            Return sResult
                        ElseIf dn.Version <> -1 Then
                            If dn.Version = 0 Then
                                sResult = oTranslator.Translate("Not Installed")
                            Else
                                sResult = ".NET " & CStr(dn.Version) & IIf(dn.ServicePack > 0, " SP " & CStr(dn.ServicePack), "")
                            End If
                        End If
                    Catch
                    End Try
                End If
                Return sResult
            End Get
        End Property

        ''' <summary>
        ''' Needs at least six cells and leaves cells 1 and 2 alone. UseItemStyleForSubItems must be
        ''' False, or the per-cell BackColor set below is not drawn.
        ''' </summary>
        Private Sub RefreshItem()
            With _componentEntry
                Text = .RequestText
                Me.SubItems(3).Text = .Hostname2
                Me.SubItems(4).Text = ProductDisplay
                Me.SubItems(5).Text = FrameworkDisplay

                Me.UseItemStyleForSubItems = False
                ' Colour rule: no framework data or no latest entry is yellow; version 2 and above
                ' is green; 0 up to below 2, including "Not Installed", is red; a negative version
                ' such as the -1 unknown value is yellow.
                If FrameworkInfo Is Nothing OrElse FrameworkInfo.Versions.GetLatest() Is Nothing Then
                    Me.SubItems(5).BackColor = Color.Yellow
                Else
                    Select Case FrameworkInfo.Versions.GetLatest.Version >= 2
                        Case True
                            Me.SubItems(5).BackColor = Color.LightGreen
                        Case Else
                            Select Case FrameworkInfo.Versions.GetLatest.Version < 2 AndAlso _
                            FrameworkInfo.Versions.GetLatest.Version >= 0
                                Case True
                                    Me.SubItems(5).BackColor = Color.Red
                                Case Else
                                    Me.SubItems(5).BackColor = Color.Yellow
                            End Select
                    End Select
                End If
            End With
        End Sub

    End Class

    Partial Public Class AgentListView
        Inherits System.Windows.Forms.ListView

        Public IsShiftDown As Boolean = False
        Public _selectedItem As ListViewItem = New ListViewItem()

        ''' <summary>
        ''' These lists are separate from the ListView's own Items, so adding here does not display
        ''' a row. AddItem and GetAllItems use only _queuedItems, and GetAllItems returns that live
        ''' list, so callers who change it change the view's queue.
        ''' </summary>
        Dim _queuedItems As List(Of AgentListItem) = New List(Of AgentListItem)
        Dim _runningItems As List(Of AgentListItem) = New List(Of AgentListItem)
        Dim _completedItems As List(Of AgentListItem) = New List(Of AgentListItem)
        Dim _installedItems As List(Of AgentListItem) = New List(Of AgentListItem)

        Public Sub New()
            ' Double buffering reduces flicker when many cells repaint.
            Me.DoubleBuffered = True
            _installedItems.Clear()
            _queuedItems.Clear()
            _runningItems.Clear()
            _completedItems.Clear()
        End Sub

        Public Function GetAllItems() As List(Of AgentListItem)
            Return _queuedItems
        End Function

        Public Sub AddItem(ByRef listItem As AgentListItem)
            _queuedItems.Add(listItem)
        End Sub

    End Class

End Class
