Imports System.IO
Imports System.IO.Compression

Namespace Utilities

    ''' <summary>Deflate compression of byte arrays.</summary>
    Public NotInheritable Class DataCompression

        Public Shared Function Compress(ByVal data As Byte()) As Byte()
            Using output As New MemoryStream()
                Using deflater As New DeflateStream(output, CompressionMode.Compress, True)
                    deflater.Write(data, 0, data.Length)
                End Using
                Return output.ToArray()
            End Using
        End Function

        Public Shared Function Decompress(ByVal data As Byte()) As Byte()
            Using input As New MemoryStream(data), inflater As New DeflateStream(input, CompressionMode.Decompress), output As New MemoryStream()
                inflater.CopyTo(output)
                Return output.ToArray()
            End Using
        End Function

    End Class

    Friend NotInheritable Class JsonEncoder
        ''' <summary>The text as a quoted JSON string.</summary>
        Friend Shared Function Escape(ByVal value As String) As String
            Return System.Web.HttpUtility.JavaScriptStringEncode(value, True)
        End Function
    End Class

End Namespace
