' Matches a status string from a device against a fixed table of error codes, then reports the
' matched code's alert number and description. The shared constructor fills the table once,
' through the builder module's AddErrorCode, before any instance can use it. Each instance runs
' ParseValue once when it is built and keeps the first table key whose pattern occurs in the
' input. GetAlertCode and GetDescription then look that key up again. All instances share the one
' table, which is assigned only in the shared constructor.
Imports Printing
Imports System.Text.RegularExpressions
Imports DalmeBex.DCA.ScanEngine.Network.Vendors.Sharp

Namespace Global.DalmeBex.DCA.ScanEngine.Network.Vendors.Sharp
    ''' <summary>
    ''' One table entry: the text reported for a code and the numeric alert code reported for it.
    ''' The table holds one entry per key.
    ''' </summary>
    Public Class ErrorCodeObject
        Public Description As String
        Public PrtAlertCode As Integer
        ''' <summary>
        ''' Description starts as an empty string rather than Nothing until an initializer sets it;
        ''' PrtAlertCode keeps the Integer default of 0.
        ''' </summary>
        Public Sub New()
            Description = ""
        End Sub
    End Class
End Namespace

Public Class ErrorCodeParser
    ''' <summary>
    ''' Holds the matched table key, or an empty string when nothing matched.
    ''' </summary>
    Private _parsedValue As String
    ''' <summary>
    ''' Shared by all instances; the shared constructor is the only place it is assigned.
    ''' </summary>
    Private Shared _codeDictionary As Dictionary(Of String, ErrorCodeObject)

    ''' <summary>
    ''' Runs once, before the class is first used. Keys must be unique, because Dictionary.Add
    ''' throws on a repeated key, and an exception here surfaces as a TypeInitializationException
    ''' that leaves the class unusable. Several keys share an alert code; for example, three entries
    ''' map to 31233 and many map to 1 or 33.
    ''' </summary>
    Shared Sub New()
        Dim codes As New Dictionary(Of String, ErrorCodeObject)
        Call AddErrorCode(codes, StringTable.GetString(46072), StringTable.GetString(46083), 1001)
        Call AddErrorCode(codes, StringTable.GetString(46180), StringTable.GetString(46191), 1001)
        Call AddErrorCode(codes, StringTable.GetString(46278), StringTable.GetString(46289), 1)
        Call AddErrorCode(codes, StringTable.GetString(46330), StringTable.GetString(46341), 33)
        Call AddErrorCode(codes, StringTable.GetString(46400), StringTable.GetString(46411), 1)
        Call AddErrorCode(codes, StringTable.GetString(46456), StringTable.GetString(46467), 33)
        Call AddErrorCode(codes, StringTable.GetString(46514), StringTable.GetString(46525), 33)
        Call AddErrorCode(codes, StringTable.GetString(46576), StringTable.GetString(46587), 33)
        Call AddErrorCode(codes, StringTable.GetString(46638), StringTable.GetString(46649), 31233)
        Call AddErrorCode(codes, StringTable.GetString(46736), StringTable.GetString(46747), 31233)
        Call AddErrorCode(codes, StringTable.GetString(46816), StringTable.GetString(46827), 31233)
        Call AddErrorCode(codes, StringTable.GetString(46882), StringTable.GetString(46893), 33)
        Call AddErrorCode(codes, StringTable.GetString(46948), StringTable.GetString(46959), 33)
        Call AddErrorCode(codes, StringTable.GetString(47028), StringTable.GetString(47039), 33)
        Call AddErrorCode(codes, StringTable.GetString(47080), StringTable.GetString(47091), 1)
        Call AddErrorCode(codes, StringTable.GetString(47156), StringTable.GetString(47167), 1)
        Call AddErrorCode(codes, StringTable.GetString(47232), StringTable.GetString(47243), 1)
        Call AddErrorCode(codes, StringTable.GetString(47298), StringTable.GetString(47309), 1)
        Call AddErrorCode(codes, StringTable.GetString(47360), StringTable.GetString(47371), 1)
        Call AddErrorCode(codes, StringTable.GetString(47446), StringTable.GetString(47457), 1)
        Call AddErrorCode(codes, StringTable.GetString(47512), StringTable.GetString(47523), 33)
        Call AddErrorCode(codes, StringTable.GetString(47574), StringTable.GetString(47585), 33)
        Call AddErrorCode(codes, StringTable.GetString(47636), StringTable.GetString(47647), 1)
        Call AddErrorCode(codes, StringTable.GetString(47698), StringTable.GetString(47709), 1)
        Call AddErrorCode(codes, StringTable.GetString(47776), StringTable.GetString(47787), 1)
        Call AddErrorCode(codes, StringTable.GetString(47842), StringTable.GetString(47853), 1)
        Call AddErrorCode(codes, StringTable.GetString(47916), StringTable.GetString(47927), 1)
        Call AddErrorCode(codes, StringTable.GetString(47990), StringTable.GetString(48001), 1)
        Call AddErrorCode(codes, StringTable.GetString(48060), StringTable.GetString(48071), 1)
        Call AddErrorCode(codes, StringTable.GetString(48130), StringTable.GetString(48141), 1)
        Call AddErrorCode(codes, StringTable.GetString(48200), StringTable.GetString(48211), 1)
        Call AddErrorCode(codes, StringTable.GetString(48270), StringTable.GetString(48281), 1)
        Call AddErrorCode(codes, StringTable.GetString(48326), StringTable.GetString(48337), 1)
        Call AddErrorCode(codes, StringTable.GetString(48392), StringTable.GetString(48403), 1)
        Call AddErrorCode(codes, StringTable.GetString(48480), StringTable.GetString(48491), 33)
        Call AddErrorCode(codes, StringTable.GetString(48534), StringTable.GetString(48545), 1)
        Call AddErrorCode(codes, StringTable.GetString(48610), StringTable.GetString(48621), 1)
        Call AddErrorCode(codes, StringTable.GetString(48666), StringTable.GetString(48677), 1)
        Call AddErrorCode(codes, StringTable.GetString(48774), StringTable.GetString(48785), 1)
        Call AddErrorCode(codes, StringTable.GetString(48832), StringTable.GetString(48843), 1)
        Call AddErrorCode(codes, StringTable.GetString(48870), StringTable.GetString(48881), 1)
        Call AddErrorCode(codes, StringTable.GetString(48942), StringTable.GetString(48947), 1)
        Call AddErrorCode(codes, StringTable.GetString(49006), StringTable.GetString(49017), 1)
        Call AddErrorCode(codes, StringTable.GetString(49048), StringTable.GetString(49059), 32)
        Call AddErrorCode(codes, StringTable.GetString(49114), StringTable.GetString(49125), 1)
        Call AddErrorCode(codes, StringTable.GetString(49218), StringTable.GetString(49229), 32)
        Call AddErrorCode(codes, StringTable.GetString(49308), StringTable.GetString(49319), 32)
        Call AddErrorCode(codes, StringTable.GetString(49434), StringTable.GetString(49445), 32)
        Call AddErrorCode(codes, StringTable.GetString(49522), StringTable.GetString(49533), 32)
        Call AddErrorCode(codes, StringTable.GetString(49602), StringTable.GetString(49613), 32)
        Call AddErrorCode(codes, StringTable.GetString(49726), StringTable.GetString(49737), 31)
        Call AddErrorCode(codes, StringTable.GetString(49826), StringTable.GetString(49837), 1)
        Call AddErrorCode(codes, StringTable.GetString(49880), StringTable.GetString(49891), 32)
        Call AddErrorCode(codes, StringTable.GetString(49954), StringTable.GetString(49965), 32)
        Call AddErrorCode(codes, StringTable.GetString(50026), StringTable.GetString(50037), 32)
        Call AddErrorCode(codes, StringTable.GetString(50100), StringTable.GetString(50111), 32)
        Call AddErrorCode(codes, StringTable.GetString(50172), StringTable.GetString(50183), 1)
        Call AddErrorCode(codes, StringTable.GetString(50260), StringTable.GetString(50271), 1)
        Call AddErrorCode(codes, StringTable.GetString(50332), StringTable.GetString(50343), 812)
        Call AddErrorCode(codes, StringTable.GetString(50422), StringTable.GetString(50433), 811)
        Call AddErrorCode(codes, StringTable.GetString(50516), StringTable.GetString(50521), 1)
        Call AddErrorCode(codes, StringTable.GetString(50560), StringTable.GetString(50567), 1)
        Call AddErrorCode(codes, StringTable.GetString(50630), StringTable.GetString(50637), 1)
        Call AddErrorCode(codes, StringTable.GetString(50700), StringTable.GetString(50707), 1)
        Call AddErrorCode(codes, StringTable.GetString(50768), StringTable.GetString(50773), 1)
        Call AddErrorCode(codes, StringTable.GetString(50844), StringTable.GetString(50849), 1)
        Call AddErrorCode(codes, StringTable.GetString(50922), StringTable.GetString(50927), 1)
        ' Assigned once, after every entry has been added.
        CodeDictionary = codes
    End Sub

    ''' <summary>
    ''' Matches the input only once, so later lookups reuse ParsedValue instead of scanning again. A
    ''' null or empty input leaves ParsedValue empty.
    ''' </summary>
    Public Sub New(ByVal value As String)
        ParsedValue = ""
        ParsedValue = ParseValue(value)
    End Sub

    ''' <summary>
    ''' The public setter lets callers replace the matched key with any text, which is why both
    ''' getters below still check the dictionary.
    ''' </summary>
    Public Property ParsedValue() As String
        Get
            Return _parsedValue
        End Get
        Set(ByVal value As String)
            _parsedValue = value
        End Set
    End Property

    Private Shared Property CodeDictionary() As Dictionary(Of String, ErrorCodeObject)
        Get
            Return _codeDictionary
        End Get
        Set(ByVal value As Dictionary(Of String, ErrorCodeObject))
            _codeDictionary = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the alert code as text; for example, a key registered with 31233 gives "31233". An
    ''' empty or unknown key gives an empty string.
    ''' </summary>
    Public Function GetAlertCode() As String
        If String.IsNullOrEmpty(ParsedValue) Then
            Return String.Empty
        ElseIf CodeDictionary.ContainsKey(ParsedValue) Then
            Return CodeDictionary(ParsedValue).PrtAlertCode.ToString()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Unlike GetAlertCode, an unknown non-empty key yields a fixed fallback text from the string
    ''' table, while an empty key still yields an empty string.
    ''' </summary>
    Public Function GetDescription() As String
        If String.IsNullOrEmpty(ParsedValue) Then
            Return String.Empty
        ElseIf CodeDictionary.ContainsKey(ParsedValue) Then
            Return CodeDictionary(ParsedValue).Description
        Else
            Return StringTable.GetString(46040)
        End If
    End Function

    ''' <summary>
    ''' Tries each table key in turn, placing it between two copies of the same string-table text to
    ''' form a regular expression, and returns the first key that matches anywhere in the input. The
    ''' key text goes into the pattern as is, so its characters keep their regex meaning. When
    ''' several keys match, the dictionary's enumeration order decides which one is returned.
    ''' </summary>
    Private Shared Function ParseValue(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        Else
            For Each code As String In CodeDictionary.Keys
                If Regex.IsMatch(value, StringTable.GetString(46067) & code & StringTable.GetString(46067)) Then
                    Return code
                End If
            Next
            ' No key matched, so ParsedValue becomes empty and both getters return an empty
            ' string, not the fallback description.
            Return String.Empty
        End If

    End Function

End Class
