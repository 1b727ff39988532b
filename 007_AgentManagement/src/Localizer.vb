Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Text.RegularExpressions
Imports DalmeBex.DCA

''' <summary>
''' The console's translator. A language is a LanguageFolder\&lt;culture&gt;.resources file whose
''' keys are the English texts, or Form_Control names for control captions; a text with no entry
''' stays as it is. en-US needs no file. The code reaches this one class under many names.
''' </summary>
Public Class Localizer

    Public Const DefaultLocale As String = "en-US"

    Public Shared Property LanguageFolder As String = AppPaths.GetDataDirectory() & "\Languages"
    ''' <summary>Set by the languagedebug argument: texts without a translation are shown in brackets.</summary>
    Public Shared Property DebugMode As Boolean

    Private Shared _instance As Translator
    Private _culture As CultureInfo = New CultureInfo(DefaultLocale)
    Private _table As New Dictionary(Of String, String)
    Private ReadOnly _originalTexts As New Dictionary(Of String, String)

    ''' <summary>A language the user can choose: its culture name and display name.</summary>
    Public Class LanguageItem
        Public ReadOnly Property Locale As String
        Public ReadOnly Property Language As String

        Public Sub New(ByVal localeName As String)
            Locale = localeName
            Language = New CultureInfo(localeName).NativeName
        End Sub

        Public Overrides Function ToString() As String
            Return Locale
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is LanguageItem Then Return Locale = CType(obj, LanguageItem).Locale
            If TypeOf obj Is CultureInfo Then Return Locale = CType(obj, CultureInfo).Name
            Return obj IsNot Nothing AndAlso (String.Equals(Locale, obj.ToString(), StringComparison.OrdinalIgnoreCase) OrElse Language = obj.ToString())
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Locale.GetHashCode()
        End Function
    End Class

#Region "Instance"
    Public Shared Function GetTranslator() As Translator
        If _instance Is Nothing Then _instance = New Translator()
        Return _instance
    End Function

    Public Shared Function GetInstance() As Translator
        Return GetTranslator()
    End Function

    Public Shared ReadOnly Property Current As Translator
        Get
            Return GetTranslator()
        End Get
    End Property
#End Region

#Region "Languages"
    Public ReadOnly Property CurrentCulture As CultureInfo
        Get
            Return _culture
        End Get
    End Property

    ''' <summary>The language of the Windows user interface.</summary>
    Public ReadOnly Property DefaultCulture As CultureInfo
        Get
            Return CultureInfo.InstalledUICulture
        End Get
    End Property

    Public ReadOnly Property CurrentLanguage As String
        Get
            Return _culture.Name
        End Get
    End Property

    Public ReadOnly Property CurrentLocale As String
        Get
            Return _culture.Name
        End Get
    End Property

    Public ReadOnly Property DefaultLanguage As String
        Get
            Return DefaultCulture.Name
        End Get
    End Property

    ''' <summary>en-US and every language file in LanguageFolder.</summary>
    Public ReadOnly Property LocaleList As List(Of String)
        Get
            Dim names As New List(Of String) From {DefaultLocale}
            If Directory.Exists(LanguageFolder) Then
                For Each file As String In Directory.GetFiles(LanguageFolder, "*.resources")
                    Dim name As String = Path.GetFileNameWithoutExtension(file)
                    Try
                        If Not names.Contains(name) AndAlso New CultureInfo(name).Name <> "" Then names.Add(name)
                    Catch ex As CultureNotFoundException
                    End Try
                Next
            End If
            Return names
        End Get
    End Property

    Public ReadOnly Property Languages As List(Of LanguageItem)
        Get
            Return LocaleList.ConvertAll(Function(n) New LanguageItem(n))
        End Get
    End Property

    Public ReadOnly Property CultureNames As List(Of LanguageItem)
        Get
            Return Languages
        End Get
    End Property

    ''' <summary>Loads the language's file, named by culture or by display name; an empty name means en-US.</summary>
    Public Sub SetLanguage(ByVal localeName As String)
        If String.IsNullOrEmpty(localeName) Then localeName = DefaultLocale
        Dim listed As LanguageItem = Languages.FirstOrDefault(Function(l) l.Equals(localeName))
        Dim culture As New CultureInfo(If(listed Is Nothing, localeName, listed.Locale))
        Dim table As New Dictionary(Of String, String)
        Dim file As String = LanguageFolder & "\" & culture.Name & ".resources"
        If IO.File.Exists(file) Then
            Using reader As New ResourceReader(file)
                For Each entry As DictionaryEntry In reader
                    table(CStr(entry.Key)) = CStr(entry.Value)
                Next
            End Using
        End If
        _culture = culture
        _table = table
    End Sub

    Public Sub ChangeLocale(ByVal localeName As String)
        SaveLanguage(localeName)
    End Sub

    ''' <summary>Switches to the language and keeps it as the settings' CultureCode.</summary>
    Public Sub SaveLanguage(ByVal localeName As String)
        SetLanguage(localeName)
        DCASettings.WriteSingleXMLValue("CultureCode", _culture.Name, "")
    End Sub
#End Region

#Region "Texts"
    ''' <summary>
    ''' The translation of text, formatted with args. Called with a key and more arguments than the
    ''' key has placeholders (Translate("Form_Control", "Default {0}", name)), the first argument is
    ''' the text used when the key has no translation.
    ''' </summary>
    Public Function Translate(ByVal text As String, ByVal ParamArray args As Object()) As String
        Dim values As New List(Of Object)
        For Each arg As Object In If(args, New Object() {})
            If TypeOf arg Is String() Then values.AddRange(CType(arg, String())) Else values.Add(arg)
        Next
        Dim isKey As Boolean = values.Count > PlaceholderCount(text) AndAlso TypeOf values(0) Is String
        Dim result As String = Nothing
        If Not _table.TryGetValue(If(text, ""), result) Then
            result = If(isKey, CStr(values(0)), text)
            If DebugMode Then result = "[" & result & "]"
        End If
        If isKey Then values.RemoveAt(0)
        If values.Count = 0 OrElse result Is Nothing Then Return result
        Try
            Return String.Format(result, values.ToArray())
        Catch ex As FormatException
            Return result
        End Try
    End Function

    Private Shared Function PlaceholderCount(ByVal text As String) As Integer
        Dim count As Integer = 0
        For Each m As Match In Regex.Matches(If(text, ""), "\{(\d+)[^}]*\}")
            count = Math.Max(count, CInt(m.Groups(1).Value) + 1)
        Next
        Return count
    End Function

    Public Function T(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function TranslateText(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function GetString(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function GetMessage(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function GetText(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function LookupString(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function Localize(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function TranslateString(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function GetTranslation(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function TranslateDefault(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function TranslateKey(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
    Public Function TranslateItem(ByVal text As String, ByVal ParamArray args As Object()) As String
        Return Translate(text, args)
    End Function
#End Region

#Region "Controls"
    ''' <summary>
    ''' Sets the caption of each control (and of each item in include) to the translation of
    ''' FormName_ControlName, falling back to the caption the control first had. Items in skip and
    ''' items without a name keep their text.
    ''' </summary>
    Public Sub TranslateControls(ByVal controls As IEnumerable, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        Dim items As New List(Of Object)
        If controls IsNot Nothing Then items.AddRange(controls.Cast(Of Object)())
        For Each extra As Object In If(include, New List(Of Object))
            items.Add(extra)
            If TypeOf extra Is ToolStrip Then items.AddRange(CollectControls(CType(extra, Control)))
        Next
        For Each item As Object In items
            If item Is Nothing OrElse (skip IsNot Nothing AndAlso skip.Contains(item)) Then Continue For
            If Not (TypeOf item Is Label OrElse TypeOf item Is ButtonBase OrElse TypeOf item Is GroupBox OrElse TypeOf item Is TabPage OrElse
                    TypeOf item Is Form OrElse TypeOf item Is ColumnHeader OrElse
                    (TypeOf item Is ToolStripItem AndAlso Not TypeOf item Is ToolStripControlHost)) Then Continue For
            If String.IsNullOrEmpty(item.Name) Then Continue For
            Dim key As String = formName & "_" & item.Name
            If Not _originalTexts.ContainsKey(key) Then _originalTexts(key) = CStr(item.Text)
            item.Text = Translate(key, _originalTexts(key))
        Next
    End Sub

    ''' <summary>Translates only the include items of the named view.</summary>
    Public Sub TranslateControls(ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        TranslateControls(Nothing, formName, skip, include)
    End Sub

    Public Sub ApplyLanguage(ByVal controls As IEnumerable, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        TranslateControls(controls, formName, skip, include)
    End Sub
    Public Sub UpdateDCAStrings(ByVal controls As IEnumerable, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        TranslateControls(controls, formName, skip, include)
    End Sub
    Public Sub ApplyTranslations(ByVal controls As IEnumerable, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        TranslateControls(controls, formName, skip, include)
    End Sub
    Public Sub PersistControls(ByVal controls As IEnumerable, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        TranslateControls(controls, formName, skip, include)
    End Sub
    Public Sub SetDockableControls(ByVal controls As IEnumerable, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        TranslateControls(controls, formName, skip, include)
    End Sub
    Public Sub SaveControlLayout(ByVal controls As Object, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        TranslateControls(CType(controls, IEnumerable), formName, skip, include)
    End Sub
    ''' <summary>Translates a control and everything in it.</summary>
    Public Sub LocalizeForm(ByVal container As Control, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        TranslateControls(CollectControls(container), formName, skip, include)
    End Sub
    Public Sub AddProfileControl(ByVal container As Control, ByVal formName As String, ByVal skip As List(Of Object), ByVal include As List(Of Object))
        LocalizeForm(container, formName, skip, include)
    End Sub

    Public Function GetControlData(ByVal container As Control) As List(Of Object)
        Return CollectControls(container)
    End Function

    ''' <summary>
    ''' Every control inside the container, and every item of the tool strips and menus among them,
    ''' at any depth (the container itself is not listed).
    ''' </summary>
    Public Shared Function CollectControls(ByVal container As Control) As List(Of Object)
        Dim found As New List(Of Object)
        If TypeOf container Is ToolStrip Then
            AddItems(CType(container, ToolStrip).Items, found)
        End If
        For Each child As Control In container.Controls
            found.Add(child)
            found.AddRange(CollectControls(child))
        Next
        Return found
    End Function

    Private Shared Sub AddItems(ByVal items As ToolStripItemCollection, ByVal found As List(Of Object))
        For Each item As ToolStripItem In items
            found.Add(item)
            If TypeOf item Is ToolStripDropDownItem Then AddItems(CType(item, ToolStripDropDownItem).DropDownItems, found)
        Next
    End Sub

    Public Shared Function GetControlList(ByVal container As Control) As List(Of Object)
        Return CollectControls(container)
    End Function
    Public Shared Function GetControls(ByVal container As Control) As List(Of Object)
        Return CollectControls(container)
    End Function
    Public Shared Function GetComponentsByType(ByVal container As Control) As List(Of Object)
        Return CollectControls(container)
    End Function
    Public Shared Function GetTextControls(ByVal container As Control) As List(Of Object)
        Return CollectControls(container)
    End Function
    Public Shared Function GetDockableControls(ByVal container As Control) As List(Of Object)
        Return CollectControls(container)
    End Function
#End Region

End Class

''' <summary>The name part of the console gives the Localizer.</summary>
Public Class Translator
    Inherits Localizer
End Class
