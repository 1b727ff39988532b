Namespace Utilities

    ''' <summary>
    ''' Every failure inside Package's serialization methods and helper setup is thrown as this
    ''' type, with the cause as inner exception.
    ''' </summary>
    Public Class PackageException
        Inherits Exception

        Public Sub New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
