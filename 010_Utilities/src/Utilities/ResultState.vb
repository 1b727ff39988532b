Namespace Utilities

    ''' <summary>How a read or parse went; ParseResult and its subclasses carry it.</summary>
    Public Class ResultState
        Public Enum [Enum]
            Unknown
            Complete
            NotExist
            Timeout
        End Enum
    End Class

    ''' <summary>ResultState under the name ParseResult uses.</summary>
    Public Class c4852bb70a98d792557e995c6ffd893f0
        Inherits ResultState
    End Class

End Namespace
