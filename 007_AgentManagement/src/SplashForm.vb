Imports DalmeBex.DCA.GUI

''' <summary>
''' Form used for splash screen on start up.
''' </summary>
Partial Public Class SplashForm
 Implements IMainView

#Region "Private Members"
#End Region

#Region "Public Members"
 ''' <summary>
 ''' True shows the close button and hides the progress bar and label; False does the reverse.
 ''' </summary>
 Public Property CanClose() As Boolean
  Get
   Return mCanClose
  End Get
  Set(ByVal value As Boolean)
   mCanClose = value
  End Set
 End Property
 Private mCanClose As Boolean
#End Region

#Region "Constructors"
#End Region

#Region "Event Handlers"
 Private Sub frmDCASplash_Load( _
  ByVal sender As Object, _
  ByVal e As System.EventArgs _
  ) Handles MyBase.Load

  Dim Branding As DCABranding = DCABranding.GetInstance
  Dim locmgr As Localizer = Localizer.GetInstance

  ' make visible/invisible certain items.
  bClose.Visible = mCanClose
  ProgressBar.Visible = Not mCanClose
  ProgressLabel.Visible = Not mCanClose

  With Branding
   ' Four lines, each ending in vbCrLf: the product name, the localized version, "©" with the
   ' current year and legal name, and the rights notice.
   lblProductInfoValue.Text = .DCAName & " " & vbCrLf & _
    locmgr.LookupString("Version {0}", _
    New AppVersion().Version.ToString) & vbCrLf & _
    "© " & Now.Year & ", " & .LegalCorporateName & vbCrLf & _
    locmgr.LookupString("All Rights Reserved") & vbCrLf

   ' Each tip gets a "- " prefix, and the {0} in the first and last tips is filled with DCAName.
   txtBestPractices.Text = _
   "- " & locmgr.LookupString( _
    "Install the {0} on a Server that is maintained 24/7", _
    DCABranding.GetInstance.DCAName) & vbCrLf & _
   "- " & locmgr.LookupString( _
    "Verify connectivity by clicking the 'test' button.") & vbCrLf & _
   "- " & locmgr.LookupString( _
    "Verify transmissions have sent successfully.") & vbCrLf & _
   "- " & locmgr.LookupString( _
    "Click on the 'Save' button after making configuration changes.") & vbCrLf & _
   "- " & locmgr.LookupString( _
    "Disable any applications using SNMP on the same system as the {0}.", _
    DCABranding.GetInstance.DCAName)

   ' Runs after both text blocks are set; it also fills in the best-practices heading.
   ApplyLocalization()

   Me.BackgroundImage = Branding.SplashLogo
   Me.BackgroundImageLayout = ImageLayout.Stretch

   ' After bringing the form to the front, its window handle is passed to
   ' NativeMethods.SetTopMost.
   Me.BringToFront()
   NativeMethods.SetTopMost(Me.Handle)
  End With

 End Sub

 Private Sub bClose_Click( _
  ByVal sender As System.Object, _
  ByVal e As System.EventArgs _
  ) Handles bClose.Click
  Me.Close()
 End Sub

 ''' <summary>
 ''' Moves the focus to the hidden dummy button when the
 ''' text box gets the focus
 ''' </summary>
 Private Sub txtBestPractices_GotFocus( _
  ByVal sender As System.Object, _
  ByVal e As System.EventArgs _
  ) Handles txtBestPractices.GotFocus

  ' Moves focus to bDummy so the read-only tips box never keeps focus.
  bDummy.Select()

 End Sub

 Private Sub tmrShow_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrShow.Tick
  ' Stopping the timer before closing keeps it from ticking again.
  tmrShow.Stop()
  Me.Close()
 End Sub
#End Region

#Region "Methods"
 ''' <summary>
 ''' collection of various controls
 ''' </summary>
 Public Function GetLocalizedControls() As System.Collections.Generic.List(Of Object) Implements IMainView.GetLocalizableControls
  ' The Static list is filled on the first call for each form instance, and later calls return
  ' that same list. It is never Nothing, so only the Count test decides.
  Static list As New List(Of Object)
  If list IsNot Nothing Then
   If list.Count > 0 Then
    Return list
   End If
  End If
  With list
   .Add(lblProductInfoValue)
   .Add(lblBestPractices)
  End With
  Return list
 End Function

 Public Function GetExcludedControls() As System.Collections.Generic.List(Of Object) Implements IMainView.GetExtraLocalizable
  ' Nothing means LocalizeForm receives no excluded controls.
  Return Nothing
 End Function

 ''' <summary>
 ''' sets the form to localize (with certain control exclusion and no list
 ''' population support)
 ''' </summary>
 Public Sub ApplyLocalization() Implements IMainView.ApplyLocalization
  Dim locmgr As Localizer = Localizer.GetInstance
  locmgr.LocalizeForm(Me, Me.Name, GetLocalizedControls, GetExcludedControls)
  ' majorLabel defaults to True, so the lookup key is the form name joined to the label name, and
  ' {0} becomes DCAName.
  SetLocalizedText( _
   lblBestPractices, _
   "{0} Best Practices:" _
  )
 End Sub

 ''' <summary>
 ''' Sets the text value of the label 
 ''' </summary>
 Public Sub SetLocalizedText( _
  ByVal oLabel As Object, _
  ByVal stringText As String, _
  Optional ByVal majorLabel As Boolean = True) _
 Implements IMainView.SetLocalizedText
  Dim Branding As DCABranding = DCABranding.GetInstance
  Dim locmgr As Localizer = Localizer.GetInstance

  With Branding
   If majorLabel Then
    ' oLabel is typed as Object, so Text and Name are resolved at run time. A form named F gives
    ' the key "F_lblBestPractices", with stringText passed along as well.
    oLabel.Text = locmgr.LookupString(Me.Name & "_" & oLabel.Name, stringText, .DCAName)
   Else
    ' Here stringText itself is used as the lookup key.
    oLabel.Text = locmgr.LookupString(stringText, .DCAName)
   End If
  End With
 End Sub
#End Region

#Region "Cleanup"
#End Region

End Class
