Imports System.Security.Cryptography
Imports System.Text

Namespace Global.DalmeBex.DCA.Helpers

    Public Class StringFunctions
        Private Shared ReadOnly _instance As New StringFunctions

        Public Shared Function GetInstance() As StringFunctions
            Return _instance
        End Function

        ''' <summary>MD5 of the text's UTF-16 bytes, as upper-case hex.</summary>
        Public Function MD5(ByVal text As String) As String
            Using hasher As MD5 = Security.Cryptography.MD5.Create()
                Return BitConverter.ToString(hasher.ComputeHash(Encoding.Unicode.GetBytes(If(text, "")))).Replace("-", "")
            End Using
        End Function
    End Class

    ''' <summary>The licence text the user accepts (EULA.txt, shipped inside this assembly).</summary>
    Public Class Copyright
        Public Shared Function GetEulaText() As String
            Using reader As New IO.StreamReader(GetType(Copyright).Assembly.GetManifestResourceStream("EULA.txt"))
                Return reader.ReadToEnd()
            End Using
        End Function
    End Class

    ''' <summary>This agent's instance ID, kept in DCAService.ini.</summary>
    Public Class DCAInstance
        Public ReadOnly Property ID As String
            Get
                Return DCASettings.GetInstance().InstanceID
            End Get
        End Property
    End Class

End Namespace

Namespace Global.DalmeBex.DCA.Helpers.Encryption

    Public Class Cipher
        Private Shared ReadOnly _instance As New Cipher

        Public Shared Function GetInstance() As Cipher
            Return _instance
        End Function

        ''' <summary>
        ''' The key as sent: its letters and digits only (the dash and spaces a user types are
        ''' dropped), upper case, at most length characters.
        ''' </summary>
        Public Function EDK(ByVal key As String, ByVal length As Integer) As String
            Dim chars As String = New String(If(key, "").Where(Function(c) Char.IsLetterOrDigit(c)).ToArray()).ToUpperInvariant()
            Return If(chars.Length > length, chars.Substring(0, length), chars)
        End Function
    End Class

End Namespace
