Public Class ResultLimiter

    Private Const MinimumRowCount As Integer = 10000

    ''' <summary>
    ''' Returns the larger of rowCount and 10000 when the statement holds a listed term or
    ''' passes IsRestrictedStatement. Otherwise rowCount comes back unchanged. For example, 500
    ''' becomes 10000 and 25000 stays 25000.
    ''' </summary>
    Public Shared Function ClampRowCount(ByVal statement As String, ByVal rowCount As Integer) As Integer
        statement = statement.Trim.ToUpper

        If statement.Contains(StringTable.GetString(37072)) OrElse
            statement.Contains(StringTable.GetString(37093)) OrElse
            statement.Contains(StringTable.GetString(37114)) OrElse
            statement.Contains(StringTable.GetString(37135)) OrElse
            statement.Contains(StringTable.GetString(37156)) OrElse
            statement.Contains(StringTable.GetString(37177)) OrElse
            statement.Contains(StringTable.GetString(37198)) Then

            If rowCount < MinimumRowCount Then
                Return MinimumRowCount
            End If
        Else
            If KeywordChecker.IsRestrictedStatement(statement) AndAlso
                rowCount < MinimumRowCount Then
                Return MinimumRowCount
            End If
        End If

        Return rowCount

    End Function

End Class
