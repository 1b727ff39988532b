' Makes implementers declare a ToString overload returning their text form.
Namespace Utilities

    <System.Obsolete("Use a JSON serializer intead")> _
    Public Interface ITextSerializable
        Overloads Function ToString() As String
    End Interface

End Namespace
