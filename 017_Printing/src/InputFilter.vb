''' <summary>
''' Screens query text against two term lists. Both checks are substring tests on a trimmed,
''' upper-cased copy, so a term also matches inside a longer word.
''' </summary>
Public Class InputFilter

    ''' <summary>
    ''' Returns True when any term of the wider list occurs in the statement. Every term checked
    ''' by ContainsSuspiciousTerm is also in this list, so a suspicious statement is always
    ''' dangerous too. Keep that subset relation when editing either list.
    ''' </summary>
    Public Shared Function ContainsDangerousTerm(ByVal statement As String) As Boolean
        ' A Nothing statement throws here rather than returning False. Upper-casing uses the
        ' current culture while Contains compares ordinally, so a stored term matches only if
        ' it is written in the upper-case form this produces.
        statement = statement.Trim.ToUpper
        ' OrElse stops at the first hit, so term order affects speed but never the result.
        ' Terms 36938 and 36789 are also checked by KeywordChecker.
        If statement.Contains(StringTable.GetString(36388)) OrElse
            statement.Contains(StringTable.GetString(36397)) OrElse
            statement.Contains(StringTable.GetString(36406)) OrElse
            statement.Contains(StringTable.GetString(36415)) OrElse
            statement.Contains(StringTable.GetString(36424)) OrElse
            statement.Contains(StringTable.GetString(36435)) OrElse
            statement.Contains(StringTable.GetString(36446)) OrElse
            statement.Contains(StringTable.GetString(36457)) OrElse
            statement.Contains(StringTable.GetString(36468)) OrElse
            statement.Contains(StringTable.GetString(36477)) OrElse
            statement.Contains(StringTable.GetString(36488)) OrElse
            statement.Contains(StringTable.GetString(36497)) OrElse
            statement.Contains(StringTable.GetString(36506)) OrElse
            statement.Contains(StringTable.GetString(36515)) OrElse
            statement.Contains(StringTable.GetString(36524)) OrElse
            statement.Contains(StringTable.GetString(36533)) OrElse
            statement.Contains(StringTable.GetString(36542)) OrElse
            statement.Contains(StringTable.GetString(36551)) OrElse
            statement.Contains(StringTable.GetString(36560)) OrElse
            statement.Contains(StringTable.GetString(31016)) OrElse
            statement.Contains(StringTable.GetString(36571)) OrElse
            statement.Contains(StringTable.GetString(36590)) OrElse
            statement.Contains(StringTable.GetString(36603)) OrElse
            statement.Contains(StringTable.GetString(36624)) OrElse
            statement.Contains(StringTable.GetString(36645)) OrElse
            statement.Contains(StringTable.GetString(36662)) OrElse
            statement.Contains(StringTable.GetString(36679)) OrElse
            statement.Contains(StringTable.GetString(36696)) OrElse
            statement.Contains(StringTable.GetString(31027)) OrElse
            statement.Contains(StringTable.GetString(36717)) OrElse
            statement.Contains(StringTable.GetString(36734)) OrElse
            statement.Contains(StringTable.GetString(36747)) OrElse
            statement.Contains(StringTable.GetString(36768)) OrElse
            statement.Contains(StringTable.GetString(36789)) OrElse
            statement.Contains(StringTable.GetString(36810)) OrElse
            statement.Contains(StringTable.GetString(36823)) OrElse
            statement.Contains(StringTable.GetString(36836)) OrElse
            statement.Contains(StringTable.GetString(36849)) OrElse
            statement.Contains(StringTable.GetString(36862)) OrElse
            statement.Contains(StringTable.GetString(36883)) OrElse
            statement.Contains(StringTable.GetString(36894)) OrElse
            statement.Contains(StringTable.GetString(36905)) OrElse
            statement.Contains(StringTable.GetString(36916)) OrElse
            statement.Contains(StringTable.GetString(36927)) OrElse
            statement.Contains(StringTable.GetString(36938)) OrElse
            statement.Contains(StringTable.GetString(36949)) OrElse
            statement.Contains(StringTable.GetString(36960)) OrElse
            statement.Contains(StringTable.GetString(36971)) OrElse
            statement.Contains(StringTable.GetString(36988)) OrElse
            statement.Contains(StringTable.GetString(37007)) OrElse
            statement.Contains(StringTable.GetString(37034)) OrElse
            statement.Contains(StringTable.GetString(37053)) OrElse
            statement.Contains(StringTable.GetString(36916)) OrElse
            statement.Contains(StringTable.GetString(36927)) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns True when any term of the narrower list occurs. This list leaves out entries the
    ''' dangerous check has, such as 36560, 31016 and 36916.
    ''' </summary>
    Public Shared Function ContainsSuspiciousTerm(ByVal statement As String) As Boolean
        ' Uses the same normalisation as ContainsDangerousTerm. Change both together, or the
        ' subset relation between their results can break.
        statement = statement.Trim.ToUpper
        If statement.Contains(StringTable.GetString(36388)) OrElse
            statement.Contains(StringTable.GetString(36397)) OrElse
            statement.Contains(StringTable.GetString(36406)) OrElse
            statement.Contains(StringTable.GetString(36415)) OrElse
            statement.Contains(StringTable.GetString(36424)) OrElse
            statement.Contains(StringTable.GetString(36435)) OrElse
            statement.Contains(StringTable.GetString(36446)) OrElse
            statement.Contains(StringTable.GetString(36457)) OrElse
            statement.Contains(StringTable.GetString(36468)) OrElse
            statement.Contains(StringTable.GetString(36477)) OrElse
            statement.Contains(StringTable.GetString(36488)) OrElse
            statement.Contains(StringTable.GetString(36497)) OrElse
            statement.Contains(StringTable.GetString(36506)) OrElse
            statement.Contains(StringTable.GetString(36515)) OrElse
            statement.Contains(StringTable.GetString(36524)) OrElse
            statement.Contains(StringTable.GetString(36533)) OrElse
            statement.Contains(StringTable.GetString(36542)) OrElse
            statement.Contains(StringTable.GetString(36551)) OrElse
            statement.Contains(StringTable.GetString(36590)) OrElse
            statement.Contains(StringTable.GetString(36603)) OrElse
            statement.Contains(StringTable.GetString(36645)) OrElse
            statement.Contains(StringTable.GetString(36662)) OrElse
            statement.Contains(StringTable.GetString(36679)) OrElse
            statement.Contains(StringTable.GetString(36734)) OrElse
            statement.Contains(StringTable.GetString(36747)) OrElse
            statement.Contains(StringTable.GetString(36768)) OrElse
            statement.Contains(StringTable.GetString(36789)) OrElse
            statement.Contains(StringTable.GetString(36810)) OrElse
            statement.Contains(StringTable.GetString(36823)) OrElse
            statement.Contains(StringTable.GetString(36836)) OrElse
            statement.Contains(StringTable.GetString(36849)) OrElse
            statement.Contains(StringTable.GetString(36862)) OrElse
            statement.Contains(StringTable.GetString(36883)) OrElse
            statement.Contains(StringTable.GetString(36894)) OrElse
            statement.Contains(StringTable.GetString(36905)) OrElse
            statement.Contains(StringTable.GetString(36938)) OrElse
            statement.Contains(StringTable.GetString(36949)) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
