''' <summary>
''' The label codecs of Jalrovik drivers. A driver's initialization string lists its labels as
''' "code=address" entries separated by ";" or line breaks, the codes being the numbers of the
''' scanner's label enum; the string itself is the codec's key.
''' </summary>
Public Class DeviceRegistry

    ''' <summary>
    ''' A label code: the number of the matching scan label.
    ''' </summary>
    Public Enum PropertyCode
        Unknown = 0
    End Enum

    Public Class CommandCodec

        Private ReadOnly _addresses As New Dictionary(Of Integer, String)

        Public Sub New(ByVal initialization As String)
            For Each entry As String In initialization.Split(New Char() {";"c, ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                Dim split As Integer = entry.IndexOf("="c)
                Dim code As Integer
                If split > 0 AndAlso Integer.TryParse(entry.Substring(0, split), code) Then _addresses(code) = entry.Substring(split + 1).Trim()
            Next
        End Sub

        ''' <summary>
        ''' The address the label is read from, or String.Empty for a label the driver lacks.
        ''' </summary>
        Public Function GetValue(ByVal code As PropertyCode) As String
            Dim address As String = Nothing
            Return If(_addresses.TryGetValue(code, address), address, String.Empty)
        End Function

        ''' <summary>
        ''' The label's value in a reply: the text after "address=" when the reply echoes the
        ''' address, else the whole reply, without padding NULs and blanks.
        ''' </summary>
        Public Function GetValue(ByVal reply As String, ByVal code As PropertyCode) As String
            Dim value As String = reply.Trim(ChrW(0), " "c, ChrW(13), ChrW(10))
            Dim address As String = GetValue(code)
            If address.Length > 0 AndAlso value.StartsWith(address & "=") Then value = value.Substring(address.Length + 1).Trim()
            Return value
        End Function

    End Class

    Public Class CommandCodecCollection

        Private ReadOnly _codecs As New Dictionary(Of String, CommandCodec)

        Public Sub AddEntry(ByVal initialization As String)
            If Not _codecs.ContainsKey(initialization) Then _codecs.Add(initialization, New CommandCodec(initialization))
        End Sub

        Public Function ContainsEntry(ByVal key As String) As Boolean
            Return key IsNot Nothing AndAlso _codecs.ContainsKey(key)
        End Function

        Default Public ReadOnly Property Item(ByVal key As String) As CommandCodec
            Get
                Return _codecs(key)
            End Get
        End Property

    End Class

End Class
