' Converts strings to and from GZip-compressed form. Text is encoded as UTF-16 (Encoding.Unicode)
' before compression and decoded the same way after decompression. The compressed bytes are
' returned either as Base64 or read back as UTF-16 characters. Each Decompress function reverses
' only its matching Compress function. Every function catches all exceptions and returns an empty
' string, so callers cannot tell a failure apart from an empty result.
Imports System.IO.Compression
Imports System.Text

Namespace Utilities
Public Class GZipHelper
    Public Shared Function CompressToString(ByVal sInput As String) As String
        Try
            Dim oMemoryStream As New IO.MemoryStream()
            ' Passing True as leaveOpen keeps oMemoryStream usable after the GZip stream is
            ' closed.
            Dim oGZipStream As New IO.Compression.GZipStream(oMemoryStream, CompressionMode.Compress, True)
            ' GetBytes runs twice, once for the data and once for the count, and both calls give
            ' the same array. Each BMP character takes two bytes, so "abc" gives 6 bytes.
            oGZipStream.Write(System.Text.Encoding.Unicode.GetBytes(sInput), _
                              0, _
                              System.Text.Encoding.Unicode.GetBytes(sInput).Length)
            ' Closing the GZip stream flushes the final compressed block and trailer. It must
            ' happen before the memory stream is read, or the output would be cut short.
            oGZipStream.Close()
            oMemoryStream.Position = 0
            Dim compressedData(CInt(oMemoryStream.Length)) As Byte
            oMemoryStream.Read(compressedData, _
                                          0, _
                                          CInt(oMemoryStream.Length))
            oGZipStream = Nothing
            oMemoryStream.Close()
            oMemoryStream = Nothing
            Return System.Text.Encoding.Unicode.GetString(compressedData)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Uses the same compression steps as CompressToString. Only the last step differs: it emits
    ''' Base64, so the result is plain ASCII text.
    ''' </summary>
    Public Shared Function CompressToBase64(ByVal sInput As String) As String
        Try
            Dim oMemoryStream As New IO.MemoryStream()
            Dim oGZipStream As New IO.Compression.GZipStream(oMemoryStream, CompressionMode.Compress, True)
            oGZipStream.Write(System.Text.Encoding.Unicode.GetBytes(sInput), _
                              0, _
                              System.Text.Encoding.Unicode.GetBytes(sInput).Length)
            oGZipStream.Close()
            oMemoryStream.Position = 0
            Dim compressedData(CInt(oMemoryStream.Length)) As Byte
            oMemoryStream.Read(compressedData, _
                                          0, _
                                          CInt(oMemoryStream.Length))
            oGZipStream = Nothing
            oMemoryStream.Close()
            oMemoryStream = Nothing
            Return Convert.ToBase64String(compressedData)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reverses CompressToString by turning the input's UTF-16 code units back into bytes and
    ''' decompressing them.
    ''' </summary>
    Public Shared Function DecompressFromString(ByVal sInput As String) As String
        Try
            Dim oMemoryStream As New IO.MemoryStream()
            oMemoryStream.Write(System.Text.Encoding.Unicode.GetBytes(sInput), _
                                0, _
                                System.Text.Encoding.Unicode.GetBytes(sInput).Length)
            Dim oGZipStream As New IO.Compression.GZipStream(oMemoryStream, CompressionMode.Decompress, True)

            ' Rewinds the stream after the write so that CopyTo reads the compressed data from the
            ' start. Without this, reading would begin at the end and find nothing.
            oMemoryStream.Position = 0

            Dim decompressedStream As New IO.MemoryStream()
            oGZipStream.CopyTo(decompressedStream)
            oGZipStream.Close()
            oGZipStream = Nothing
            oMemoryStream.Close()
            oMemoryStream = Nothing
            ' Decodes the output as UTF-16 to match the Encoding.Unicode used when compressing.
            Return System.Text.Encoding.Unicode.GetString(decompressedStream.ToArray())
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Shared Function DecompressFromBase64(ByVal sInput As String) As String
        Try
            Dim oMemoryStream As New IO.MemoryStream()
            ' FromBase64String throws on malformed input, and the catch below turns that into an
            ' empty string.
            Dim inputAsBytes() As Byte = Convert.FromBase64String(sInput)
            oMemoryStream.Write(inputAsBytes, 0, inputAsBytes.Length)
            Dim oGZipStream As New IO.Compression.GZipStream(oMemoryStream, CompressionMode.Decompress, True)
            oMemoryStream.Position = 0
            Dim decompressedStream As New IO.MemoryStream()
            oGZipStream.CopyTo(decompressedStream)
            oGZipStream.Close()
            oGZipStream = Nothing
            oMemoryStream.Close()
            oMemoryStream = Nothing
            Return System.Text.Encoding.Unicode.GetString(decompressedStream.ToArray())
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
End Namespace
