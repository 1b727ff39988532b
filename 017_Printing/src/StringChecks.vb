''' <summary>
''' Offers shared containment tests against string-table entries, with no state kept between calls.
''' The keyword test trims and upper-cases its input and returns False for Nothing; the table entry
''' itself is not upper-cased. The model test upper-cases both sides and returns on the first of
''' three matches. Its model argument must not be Nothing, since ToUpper is called on it directly.
''' </summary>
Public Class StringChecks

#Region "methods"

    Public Shared Function ContainsKeyword(ByVal text As String) As Boolean
        Dim result As Boolean
        If text Is Nothing Then
            result = False
        Else
            text = text.Trim().ToUpper()
            If text.Contains(StringTable.c8c581470eeb1be83d13fdcf348b6746b(3815)) Then
                result = True
            Else
                result = False
            End If
        End If
        Return result
    End Function

    Public Shared Function ContainsKnownModel(ByVal model As String) As Boolean
        Dim models As New List(Of String)
        models.Add(StringTable.c8c581470eeb1be83d13fdcf348b6746b(8764))
        models.Add(StringTable.c8c581470eeb1be83d13fdcf348b6746b(8795))
        models.Add(StringTable.c8c581470eeb1be83d13fdcf348b6746b(8824))
        For Each name As String In models
            If model.ToUpper().Contains(name.ToUpper()) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class
