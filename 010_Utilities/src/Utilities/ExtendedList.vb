' Extends List(Of T) with helpers that join its items into one string, and that compare this
' joined text with a list of strings.
Namespace Utilities
Public Class ExtendedList(Of T)

    Inherits List(Of T)

    Sub New()
    End Sub

    Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub

    Sub New(ByVal collection As IEnumerable(Of T))
        MyBase.New(collection)
    End Sub

    Function JoinItems(ByVal separator As String) As String
        Try
            ' Copying into List(Of String) throws for item types other than String, and the catch
            ' turns that into a Nothing return.
            Dim items As New List(Of String)(Me)
            Return String.Join(separator, items.ToArray())
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Function JoinItems() As String
        Return JoinItems("")
    End Function

    Function ContentEquals(ByVal other As List(Of String)) As Boolean
        If Me IsNot Nothing Then
            If Me.Count > 0 Then
                ' Only a non-empty list whose first item is a String is compared. An empty list
                ' gives False even when other is empty.
                If TypeOf (Me(0)) Is String Then
                    Dim items As New List(Of String)(Me)
                    ' Both sides are joined with no separator, so item boundaries are lost:
                    ' {"ab","c"} and {"a","bc"} produce the same joined text.
                    Return BaseConverter.EncodingHelper.Encode(String.Join("", items.ToArray())) = BaseConverter.EncodingHelper.Encode(String.Join("", other.ToArray()))
                End If
            End If
        End If
        Return False
    End Function
End Class
End Namespace
