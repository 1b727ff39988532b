' Describes a sort by column name and direction, so a list can be sorted on several columns in
' order. ISortable declares sorting by a name, by one SortSpec or by a list of them.
Namespace Utilities
Public Class Sorting

#Region " Sort class "

    'Allows multi-column sort to be easily setup on a List
    Public Class SortSpec
        Public Key As String
        Public Direction As SortType
        Public Sub New(ByVal colName As String, Optional ByVal sort As SortType = SortType.Asc)
            Me.Key = colName
            Me.Direction = sort
        End Sub
        Public Overrides Function ToString() As String
            ' For example, New SortSpec("Name", SortType.Desc) gives "SortParam: Name - DESC".
            Return "SortParam: " & Key & " - " & [Enum].GetName(GetType(SortType), Direction).ToUpper()
        End Function
    End Class

    Public Enum SortType As Integer
        Asc = 0
        Desc = 1
    End Enum

    <Obsolete("Don't use Dalmebex.Core anymore")> _
    Public Interface ISortable
        Sub Sort(ByVal colName As String, Optional ByVal direction As SortType = SortType.Asc)
        Sub Sort(ByVal sortParam As SortSpec)
        Sub Sort(ByVal sortList As List(Of SortSpec))
    End Interface

#End Region

End Class
End Namespace
