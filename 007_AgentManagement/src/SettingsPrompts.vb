''' <summary>
''' Builds a translated Yes/No dialog that asks whether to keep the settings shown in the UI or load
''' the ones retrieved from the server.
''' </summary>
Public Class SettingsPrompts
    Public Shared Function BuildSaveChangesPrompt(ByVal images As DalmeBex.DCA.GUI.GUIImages.ImageSet) As MessageDialog
        Dim lang As Localizer = Localizer.GetTranslator()
        Dim message As String
        message = lang.Translate("The settings displayed in the UI do not match the current saved settings. This is expected if you have made local changes, otherwise it indicates new settings have been retrieved from the server." & vbCrLf & vbCrLf & "Yes - this will save the settings as currently displayed in this UI, disregarding any potential settings from the server." & vbCrLf & vbCrLf & "No - this will discard any settings in this UI and will load the retrieved settings from the server.")
        ' HelpImage and HelpLargeImage come from the passed copy of the image set, and the title
        ' and body both go through Translate.
        Return New MessageDialog(images.HelpImage, lang.Translate("Save changes?"), images.HelpLargeImage, message, MessageDialog.DialogButtons.YesNo)
    End Function

End Class
