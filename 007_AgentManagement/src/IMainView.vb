''' <summary>
''' A form or control that translates its own texts: the controls the translation skips, the
''' extra items it also takes (menus, columns), the call that translates the view, and one that
''' sets a control's text from a format.
''' </summary>
Public Interface IMainView
    Function GetLocalizableControls() As List(Of Object)
    Function GetExtraLocalizable() As List(Of Object)
    Sub ApplyLocalization()
    Sub SetLocalizedText(ByVal control As Object, ByVal defaultText As String, Optional ByVal useKey As Boolean = True)
End Interface

''' <summary>The same contract under the name the configuration controls use.</summary>
Public Interface IConfigView
    Inherits IMainView
End Interface
