Imports System.IO
Imports System.Resources
Imports AgentManagement

''' <summary>The translator: a language file's entries where it has them, the text itself where not.</summary>
Public Class LocalizerTests

    <Fact>
    Public Sub TranslatesFromLanguageFileAndFallsBackToTheText()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "lang" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Using writer As New ResourceWriter(Path.Combine(folder, "de-DE.resources"))
            writer.AddResource("Save changes?", "Änderungen speichern?")
            writer.AddResource("Web Service: {0}", "Webdienst: {0}")
            writer.AddResource("TestForm_lblTitle", "Titel")
        End Using
        Dim previous As String = Localizer.LanguageFolder
        Localizer.LanguageFolder = folder
        Dim translator As Localizer = Localizer.GetTranslator()
        Try
            Assert.Equal({"en-US", "de-DE"}, translator.LocaleList.ToArray())
            translator.SetLanguage("de-DE")
            Assert.Equal("Änderungen speichern?", translator.Translate("Save changes?"))
            Assert.Equal("Webdienst: http://127.0.0.1", translator.GetString("Web Service: {0}", New String() {"http://127.0.0.1"}))
            Assert.Equal("Not translated 3", translator.T("Not translated {0}", 3))
            ' A Form_Control key without an entry falls back to the default text given with it.
            Assert.Equal("Printer DCA - Setup", translator.TranslateText("TestForm_Caption", "{0} - Setup", "Printer DCA"))

            Dim title As New Label With {.Name = "lblTitle", .Text = "Title"}
            Dim input As New TextBox With {.Name = "txtTitle", .Text = "typed"}
            translator.TranslateControls(New List(Of Object) From {title, input}, "TestForm", Nothing, Nothing)
            Assert.Equal("Titel", title.Text)
            Assert.Equal("typed", input.Text)

            translator.SetLanguage("")
            Assert.Equal("en-US", translator.CurrentCulture.Name)
            Assert.Equal("Save changes?", translator.Translate("Save changes?"))
            translator.TranslateControls(New List(Of Object) From {title}, "TestForm", Nothing, Nothing)
            Assert.Equal("Title", title.Text)
        Finally
            Localizer.LanguageFolder = previous
            translator.SetLanguage("en-US")
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
