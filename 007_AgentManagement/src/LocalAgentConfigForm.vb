''' <summary>
''' Lets the user review and edit the local print agent configurations of one host and send back
''' only the entries that changed. LoadConfiguration fills the configurations collection, records
''' each entry's hash code in configurationHashes at the same position, and adds one ListView row
''' per entry. Checking rows rewrites each entry's "Scan Device" detail by its row index. So rows,
''' configurations and hashes must stay in the same order. On Save, entries whose current hash
''' differs from the recorded one are raised through ConfigurationsSaved with the host name. Cancel
''' asks for confirmation when such differences exist.
''' </summary>
Public Class LocalAgentConfigForm
    Implements IMainView

    ''' <summary>
    ''' A ListView row that keeps a reference to its configuration, so selected rows map back to
    ''' their entries. The first cell is left blank and the next cells show printer name, driver
    ''' info and physical port.
    ''' </summary>
    Public Class ConfigItem
        Inherits ListViewItem
        Private itemConfiguration As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration.Configuration
        Public Sub New(ByVal config As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration.Configuration)
            MyBase.New(New String() {"", config.PrinterName, config.DriverInfo,
                                     config.PhysicalPort})
            Me.itemConfiguration = config
        End Sub

        Public ReadOnly Property Configuration() As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration.Configuration
            Get
                Return itemConfiguration
            End Get
        End Property
    End Class

    Public Delegate Sub ConfigurationsSavedHandler(ByVal ip As String, ByVal configurations As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration)
    Public Event ConfigurationsSaved As ConfigurationsSavedHandler

    Public ReadOnly Property HasSavedChanges() As Boolean
        Get
            Return savedChanges
        End Get
    End Property


    Private configurations As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration
    Private configurationHashes As List(Of Integer)
    Private savedChanges As Boolean
    Private changedConfigurations As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration
    Private hostName As String = ""

    ''' <summary>
    ''' The Nothing check keeps any configurations that LoadConfiguration already stored if it ran
    ''' before the form was shown.
    ''' </summary>
    Private Sub LocalAgentConfigForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim branding As DalmeBex.DCA.GUI.DCABranding = DalmeBex.DCA.GUI.DCABranding.GetInstance()
        Me.Icon = branding.MainIcon
        ' Me.Text is set to the template first because the next line builds the translation key
        ' from Me.Name and Me.Text. The template also serves as the fallback, with the brand name
        ' as its format argument.
        Me.Text = "{0} - Local Print Agent Configuration"
        Me.Text = Localizer.GetTranslator().GetTranslation(String.Concat(Me.Name, "_", Me.Text), "{0} - Local Print Agent Configuration", branding.DCAName)
        branding = Nothing

        If Me.configurations Is Nothing Then
            Me.configurations = New DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration
        End If
    End Sub

    Public Sub ShowNotice(ByVal source As Object, ByVal message As String, Optional ByVal showDialog As Boolean = True) Implements IMainView.SetLocalizedText
    End Sub
    ''' <summary>
    ''' Compares each entry's current hash with the hash recorded at the same index when loading.
    ''' Any exception returns False, such as configurationHashes still being Nothing because
    ''' LoadConfiguration never ran.
    ''' </summary>
    Private Function HasUnsavedChanges() As Boolean
        Try
            Dim index As Integer = 0
            For Each config As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration.Configuration In Me.configurations
                Dim hash As Integer = config.GetHashCode()
                If Not hash.Equals(Me.configurationHashes(index)) Then
                    Return True
                End If
                index = index + 1
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Leaves changedConfigurations untouched when nothing differs. If the walk throws, it replaces
    ''' the collection with an empty one, so Save then raises an empty set.
    ''' </summary>
    Private Sub CollectChangedConfigurations()
        Try
            If Me.HasUnsavedChanges = False Then
                Return
            End If

            Me.changedConfigurations = New DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration

            Dim index As Integer = 0
            For Each config As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration.Configuration In Me.configurations
                Dim hash As Integer = config.GetHashCode()
                If Not hash.Equals(Me.configurationHashes(index)) Then
                    Me.changedConfigurations.Add(config)
                End If
                index = index + 1
            Next
        Catch ex As Exception
            Me.changedConfigurations = New DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration
        End Try
    End Sub
    ''' <summary>
    ''' Appends to the existing collections and does not clear them, so a second call adds more
    ''' rows. Each entry's hash is taken as it arrives, and that hash is the baseline for change
    ''' detection.
    ''' </summary>
    Public Sub LoadConfiguration(ByVal host As String, ByVal agentConfig As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration)
        If Me.configurations Is Nothing Then
            Me.configurations = New DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration
        End If
        If Me.configurationHashes Is Nothing Then
            Me.configurationHashes = New List(Of Integer)
        End If
        For Each config As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration.Configuration In agentConfig
            ' The entry is added to configurations before its row is checked. Setting Checked
            ' raises lvData_ItemChecked, which indexes configurations for every row present so
            ' far.
            configurations.Add(config)
            configurationHashes.Add(config.GetHashCode)
            Dim scanDevice As String = config.ConfigurationDetails("Scan Device")
            Me.lvData.Items.Add(New ConfigItem(config))
            ' CBool fails on text that is not a Boolean literal, so the "Scan Device" detail must
            ' hold a True or False value.
            Me.lvData.Items(Me.lvData.Items.Count - 1).Checked = CBool(scanDevice)
        Next
        Me.hostName = host
        Me.lblHostname.Text = host
    End Sub
    ''' <summary>
    ''' In an instance method, a Static local is kept per form instance. Nothing adds to this list,
    ''' so every call returns the same empty list.
    ''' </summary>
    Public Function GetExcludedValues() As List(Of Object) Implements IMainView.GetLocalizableControls
        Static excludedValues As New List(Of Object)
        If excludedValues IsNot Nothing Then
            If excludedValues.Count > 0 Then Return excludedValues
        End If

        If excludedValues Is Nothing Then
            excludedValues = New List(Of Object)
        End If
        Return excludedValues
    End Function
    ''' <summary>
    ''' The first call names the three column headers and caches them. Later calls see a non-empty
    ''' list and return it without renaming.
    ''' </summary>
    Public Function GetColumnNames() As List(Of Object) Implements IMainView.GetExtraLocalizable
        Static columnNames As New List(Of Object)
        If columnNames IsNot Nothing Then
            If columnNames.Count > 0 Then Return columnNames
        End If
        With columnNames
            Me.chEnable.Name = "chEnable"
            .Add(Me.chEnable)
            Me.chPrinterName.Name = "chPrinterName"
            .Add(Me.chPrinterName)
            Me.chDriverName.Name = "chDriverName"
            .Add(Me.chDriverName)
        End With
        If columnNames Is Nothing Then
            columnNames = New List(Of Object)
        End If
        Return columnNames
    End Function

    ''' <summary>
    ''' Exceptions from localization are swallowed, so a failure leaves the controls as they were.
    ''' </summary>
    Public Sub SaveFormLayout() Implements IMainView.ApplyLocalization
        Try
            Dim dockableControls As New List(Of Object)
            dockableControls.AddRange(Localizer.GetDockableControls(Me))
            Localizer.GetTranslator().SetDockableControls(dockableControls, Me.Name, Me.GetExcludedValues(), Me.GetColumnNames())
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Case-insensitive matching upper-cases both strings. For example, "HP Printer" with "print"
    ''' becomes "HP PRINTER" with "PRINT", which gives True.
    ''' </summary>
    Private Function ContainsText(ByVal text As String, ByVal searchText As String, ByVal matchCase As Boolean)
        If matchCase = True Then
            Return text.Contains(searchText)
        Else
            Return text.ToUpper.Contains(searchText.ToUpper)
        End If
    End Function

    ''' <summary>
    ''' Two passes make every "Scan Device" detail mirror the current checkboxes: all are cleared,
    ''' then each checked index is set. Row index must equal the entry's index in configurations.
    ''' </summary>
    Private Sub lvData_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvData.ItemChecked

        For index As Integer = 0 To Me.lvData.Items.Count - 1
            Me.configurations.Item(index).ConfigurationDetails("Scan Device") = False
        Next

        For Each checkedIndex In Me.lvData.CheckedIndices
            Me.configurations.Item(checkedIndex).ConfigurationDetails("Scan Device") = True
        Next
    End Sub

    ''' <summary>
    ''' Combines the key's value across the selected rows that have it. The result is Checked or
    ''' Unchecked if all agree and Indeterminate at the first mismatch. For example, True, True,
    ''' False stops at the third row as Indeterminate. If no selected row has the key, the result
    ''' stays at its default, Unchecked.
    ''' </summary>
    Private Function GetCheckState(ByVal key As String) As CheckState
        Dim result As CheckState
        Dim value As Boolean? = Nothing
        For Each item As ConfigItem In Me.lvData.SelectedItems
            Dim config As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.AgentConfiguration.Configuration = item.Configuration
            If config.ConfigurationDetails IsNot Nothing Then
                If config.ConfigurationDetails.ContainsKey(key) = True Then
                    If value.HasValue = False Then
                        value = CBool(config.ConfigurationDetails(key))
                    Else
                        If Not (CBool(config.ConfigurationDetails(key)) = value) Then
                            result = System.Windows.Forms.CheckState.Indeterminate
                            value = Nothing
                            Exit For
                        End If
                    End If
                End If
            End If
            config = Nothing
        Next
        If value.HasValue Then
            If value = True Then
                result = System.Windows.Forms.CheckState.Checked
            Else
                result = System.Windows.Forms.CheckState.Unchecked
            End If
        End If
        Return result
    End Function

    Private Sub bSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bSave.Click
        ' Only entries that differ from their loaded hash are sent, together with the host given
        ' to LoadConfiguration. The form closes whether or not anything was raised.
        If HasUnsavedChanges() = True Then
            Call CollectChangedConfigurations()
            RaiseEvent ConfigurationsSaved(Me.hostName, Me.changedConfigurations)
        End If
        Me.Close()
    End Sub

    Private Sub bCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bCancel.Click
        ' The form closes only when the user confirms; answering No leaves it open with the edits
        ' intact.
        If HasUnsavedChanges() = True Then
            Dim translator As Localizer = Localizer.GetTranslator()
            Dim dialog As New MessageDialog(DalmeBex.DCA.GUI.ResourceLoader.getImage("exclamation.png"),
                                            translator.Translate("Save Changes"),
                                            DalmeBex.DCA.GUI.ResourceLoader.getImage("exclamation_large.png"),
                                            translator.Translate("There are unsaved changes made to your Local Print Agent configurations. Are you sure you would like to cancel?"),
                                            MessageDialog.DialogButtons.YesNo)
            If dialog.Result = MessageDialog.ConfirmResult.Confirmed Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    Private Sub lvData_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles lvData.ColumnWidthChanged
        ' Dragging a column narrower than its minimum snaps it back. For example, column 1 dragged
        ' to 120 is reset to 250. The reassignment raises this event again, but then the width
        ' equals the minimum, so it does not repeat.
        Dim minimumWidth As Integer = Me.GetMinimumColumnWidth(e.ColumnIndex)
        If Me.lvData.Columns(e.ColumnIndex).Width < minimumWidth Then
            Me.lvData.Columns(e.ColumnIndex).Width = minimumWidth
            Me.lvData.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Columns 0 and 3 have a minimum of 60, and columns 1 and 2 have 250. Any other index gets 0,
    ''' meaning no limit.
    ''' </summary>
    Private Function GetMinimumColumnWidth(ByRef columnIndex As Integer) As Integer
        Dim width As Integer
        Select Case columnIndex
            Case 0
                width = 60
            Case 1, 2
                width = 250
            Case 3
                width = 60
            Case Else
                width = 0
        End Select
        Return width
    End Function
End Class
