''' <summary>
''' Reports whether text contains any of ten phrases fetched from StringTable, after trimming and
''' upper-casing it; a Nothing input returns False without being examined.
''' </summary>
Public Class NullSafeTextFilter

#Region "Methods"

    Public Shared Function IsBlockedText(ByVal text As String) As Boolean

        If (text Is Nothing) Then
            ' Nothing converted to Boolean is False, so a null argument counts as not blocked.
            Return Nothing
        End If

        text = text.Trim.ToUpper

        If text.Contains(StringTable.GetString(45870)) OrElse _
            text.Contains(StringTable.GetString(45887)) OrElse _
            text.Contains(StringTable.GetString(45904)) OrElse _
            text.Contains(StringTable.GetString(45921)) OrElse _
            text.Contains(StringTable.GetString(45938)) OrElse _
            text.Contains(StringTable.GetString(45955)) OrElse _
            text.Contains(StringTable.GetString(45972)) OrElse _
            text.Contains(StringTable.GetString(45989)) OrElse _
            text.Contains(StringTable.GetString(46006)) OrElse _
            text.Contains(StringTable.GetString(46023)) Then

            Return True

        End If

        Return False

    End Function

#End Region

End Class
