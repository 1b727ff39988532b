''' <summary>
''' The fax and scan-to-fax counters of a device. Their OIDs are in the string table that is absent
''' from the source, so none is read and Results stays empty.
''' </summary>
Public Class FaxCounterReader
    Public ReadOnly Results As New Dictionary(Of String, String)

    Public Sub New(ByVal address As String, ByVal community As String, ByVal timeout As Integer, ByRef resolver As ValueResolver, ByVal scanFax As Boolean)
    End Sub
End Class
