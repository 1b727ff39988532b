' Tests text for any of nine phrases fetched from StringTable and raises integers to a fixed
' floor; the two shared functions are independent and keep no state.
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.DCA.Helpers

Public Class KeywordFilter

#Region "Methods"

    Private Const MinimumValue As Integer = 20000

    Public Shared Function ContainsBlockedWord(ByVal text As String) As Boolean
        Dim result As Boolean = False

        ' Trimming and upper-casing first means each check sees the input without surrounding
        ' spaces and in upper case.
        text = text.Trim.ToUpper

        If text.Contains(StringTable.GetString(45721)) OrElse _
                text.Contains(StringTable.GetString(45740)) OrElse _
                text.Contains(StringTable.GetString(45757)) OrElse _
                text.Contains(StringTable.GetString(45774)) OrElse _
                text.Contains(StringTable.GetString(45791)) OrElse _
                text.Contains(StringTable.GetString(45806)) OrElse _
                text.Contains(StringTable.GetString(45821)) OrElse _
                text.Contains(StringTable.GetString(45836)) OrElse _
                text.Contains(StringTable.GetString(45853)) Then
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the larger of value and MinimumValue: 15000 becomes 20000, while 20000 and 25000
    ''' come back unchanged.
    ''' </summary>
    Public Shared Function ClampToMinimum(ByVal value As Integer) As Integer
        If value >= MinimumValue Then
            Return value
        Else
            Return MinimumValue
        End If
    End Function

#End Region

End Class
