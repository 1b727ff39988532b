''' <summary>
''' Hashes a string to 32 bits FNV-1a style, XORing each UTF-16 code unit then multiplying; null
''' returns the starting offset.
''' </summary>
Friend NotInheritable Class HashHelper
    Friend Shared Function ComputeHash(ByVal text As String) As UInt32
        Dim hash As UInt32 = 2166136261UI

        If text IsNot Nothing Then
            For i As Integer = 0 To text.Length - 1
                hash = CUInt((CULng(AscW(text(i)) Xor hash) * 16777619UL) And &HFFFFFFFFUL)
            Next

        End If
        Return hash
    End Function

End Class
