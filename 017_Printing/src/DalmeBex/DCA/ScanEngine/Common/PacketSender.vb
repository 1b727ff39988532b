Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>
    ''' The values of a PJL reply: each line NAME=VALUE adds VALUE to the list kept under NAME, so a
    ''' name the reply repeats keeps every value in reply order.
    ''' </summary>
    Public Class PacketSender
        Public ReadOnly Entries As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

        Public Sub Load(ByVal reply As PrinterReply)
            If reply Is Nothing Then Return
            For Each line As String In reply.Text.Split(New Char() {ChrW(13), ChrW(10), ChrW(12)}, StringSplitOptions.RemoveEmptyEntries)
                Dim separator As Integer = line.IndexOf("="c)
                If separator > 0 Then
                    Dim name As String = line.Substring(0, separator).Trim()
                    If Not Entries.ContainsKey(name) Then Entries.Add(name, New List(Of String))
                    Entries(name).Add(line.Substring(separator + 1).Trim().Trim(""""c))
                End If
            Next
        End Sub

        Public ReadOnly Property Results() As PacketSender
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ValueLists() As Dictionary(Of String, List(Of String))
            Get
                Return Entries
            End Get
        End Property
    End Class
End Namespace
