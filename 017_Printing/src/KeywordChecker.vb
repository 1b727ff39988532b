Public Class KeywordChecker

    ''' <summary>
    ''' Trims and upper-cases again, so callers may pass raw text. Terms 36938 and 36789 are
    ''' shared with InputFilter's lists.
    ''' </summary>
    Public Shared Function IsRestrictedStatement(ByVal statement As String) As Boolean
        statement = statement.Trim.ToUpper
        If statement.Contains(StringTable.GetString(36938)) OrElse
            statement.Contains(StringTable.GetString(36789)) OrElse
            statement.Contains(StringTable.GetString(37711)) OrElse
            statement.Contains(StringTable.GetString(37730)) OrElse
            statement.Contains(StringTable.GetString(37751)) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
