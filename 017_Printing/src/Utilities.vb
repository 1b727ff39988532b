' Reads device values through a ValueResolver and turns packed timestamps into ParsedEntry
' objects. TimestampParser reads fixed-position two-digit fields from digit text, or from a byte
' list first expanded to two hex characters per byte, and applies an optional signed hour and
' minute offset. PathResolver builds its slash-separated RawPath in the constructor by stepping
' through indexes under a base OID, and Segments splits that path on demand. ResponseReader makes
' one GetValue call when constructed and keeps the text for Result.
Imports System.Net

Public Class TimestampParser

    ''' <summary>
    ''' Only lengths 16, 18, 22 and 24 are parsed; anything else, or empty input, returns Nothing. A
    ''' field that fails conversion, or a date the DateTime constructor rejects, throws to the
    ''' caller because nothing here catches it.
    ''' </summary>
    Public Shared Function ParseTimestamp(ByVal value As String) As ParsedEntry

        If Not String.IsNullOrEmpty(value) Then
            If value.Length = &H10 OrElse value.Length = &H12 OrElse value.Length = &H16 OrElse value.Length = &H18 Then
                Dim year As Integer = CInt(CLng(StringTable.GetString(164) & value.Substring(0, 4)))
                Dim month As Integer = CInt(CLng(StringTable.GetString(164) & value.Substring(4, 2)))
                Dim day As Integer = CInt(CLng(StringTable.GetString(164) & value.Substring(6, 2)))
                Dim hour As Integer = CInt(CLng(StringTable.GetString(164) & value.Substring(8, 2)))
                Dim minute As Integer = CInt(CLng(StringTable.GetString(164) & value.Substring(10, 2)))
                Dim second As Integer = CInt(CLng(StringTable.GetString(164) & value.Substring(12, 2)))
                ' The two-digit field is multiplied by 100, so "05" gives 500 ms.
                Dim millisecond As Integer = CInt(CLng(StringTable.GetString(164) & value.Substring(14, 2)) * &H64)
                Dim subtractOffset As Boolean = False
                Dim offsetHours As Integer = 0
                Dim offsetMinutes As Integer = 0
                ' Only lengths 22 and 24 carry an offset; in an 18-character value the last two
                ' characters are ignored, as are the final two of a 24-character value.
                If value.Length = &H16 OrElse value.Length = &H18 Then
                    Dim direction As String = value.Substring(&H10, 2)
                    ' A direction matching neither table entry leaves the offset at zero.
                    If direction = StringTable.GetString(119477) OrElse direction = StringTable.GetString(119482) Then
                        If direction = StringTable.GetString(119477) Then
                            subtractOffset = True
                        End If
                        offsetHours = CInt(CLng(StringTable.GetString(164) & value.Substring(&H12, 2)))
                        offsetMinutes = CInt(CLng(StringTable.GetString(164) & value.Substring(20, 2)))
                    End If
                End If
                Dim timestamp As New DateTime(year, month, day, hour, minute, second, millisecond, DateTimeKind.Utc)
                If subtractOffset Then
                    ' The offset is applied to a value already marked Utc; for example 5 hours 30
                    ' minutes with subtractOffset gives AddMinutes(-330).
                    timestamp = timestamp.AddMinutes(CDbl(-(offsetHours * 60 + offsetMinutes)))
                Else
                    timestamp = timestamp.AddMinutes(CDbl(offsetHours * 60 + offsetMinutes))
                End If

                Return New ParsedEntry(timestamp)
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function ParseTimestamp(ByVal value As List(Of Byte)) As ParsedEntry

        If value IsNot Nothing Then
            If value.Count > 0 Then
                Dim hexText As String = Nothing
                ' Hex drops leading zeros, so PadLeft keeps each byte at two characters (7 becomes
                ' "07"). This makes 8, 9, 11 or 12 bytes match the lengths the string overload
                ' accepts.
                For Each valueByte As Byte In value
                    hexText &= Hex(valueByte).PadLeft(2, "0"c)
                Next
                Return TimestampParser.ParseTimestamp(hexText)
            End If
        End If
        Return Nothing
    End Function

End Class
Public Class PathResolver

    Private _rawPath As String

    ''' <summary>
    ''' QueryInputIndexes runs before ReadIdentity, so _rawPath is already set when the second call
    ''' starts.
    ''' </summary>
    Sub New(ByVal address As IPAddress, ByVal community As String, ByVal port As Integer, ByRef queryClient As ValueResolver)
        _rawPath = QueryInputIndexes(address, community, port, queryClient)
        ReadIdentity(address.ToString(), community, port, queryClient)
    End Sub

    ''' <summary>
    ''' A new list is built on each read, so changing it never alters _rawPath.
    ''' </summary>
    Public ReadOnly Property Segments() As List(Of String)
        Get
            If Not String.IsNullOrEmpty(_rawPath) Then
                Return SplitPath(_rawPath)
            Else
                Return New List(Of String)
            End If
        End Get
    End Property

    Public Property RawPath() As String
        Get
            Return _rawPath
        End Get
        Set(ByVal value As String)
            _rawPath = value
        End Set
    End Property

    Private Function SplitPath(ByVal path As String) As List(Of String)

        Dim parts As List(Of String) = New List(Of String)
        If Not String.IsNullOrEmpty(path) Then
            parts = New List(Of String)(path.Split("/"c))
        End If
        Return parts
    End Function

    Private Function QueryInputIndexes(ByVal address As IPAddress, ByVal community As String, ByVal port As Integer, ByRef queryClient As ValueResolver) As String

        Dim indexes As String = ""
        Try
            Dim oid As String = "1.3.6.1.2.1.43.8.2.1.2.1"
            Dim index As String = ""
            Dim seenIndexes As New List(Of String)()
            ' The loop ends when oid becomes empty or an index repeats; seenIndexes prevents a
            ' repeating reply from cycling forever.
            While Not String.IsNullOrEmpty(oid)
                Dim response As String = queryClient.GetValue(address.ToString(), oid, community, port, False, False, True, False, ValueKinds.[Enum].None)
                If Not String.IsNullOrEmpty(oid) Then
                    If oid.Contains("1.3.6.1.2.1.43.8.2.1.2.1") Then
                        oid = oid.Replace(StringTable.GetString(119510), "")
                        ' The index is the text before the first "."; if none is left, Remove(-1)
                        ' throws and the Catch returns "".
                        index = oid.Remove(oid.IndexOf("."))
                        If Not seenIndexes.Contains(index) Then
                            seenIndexes.Add(index)
                            indexes &= index & "/"
                        Else
                            Exit While
                        End If
                        oid = "1.3.6.1.2.1.43.8.2.1.2.1"
                    Else
                        index = ""
                    End If
                Else
                    index = ""
                End If
                ' An empty index clears oid and ends the loop; otherwise the next OID is the base
                ' plus the index plus one, so index "3" continues with base & ".4" and the suffix.
                oid = CStr(IIf(Not String.IsNullOrEmpty(index), oid & "." & CStr(Val(index) + 1) & StringTable.GetString(91), ""))
            End While

            Dim checkOid As String = "1.3.6.1.2.1.43.8.2.1.9.1"
            Dim checkResponse As String = queryClient.GetValue(address.ToString(), checkOid, community, port, False, True, False, False, ValueKinds.[Enum].None)
            If Not String.IsNullOrEmpty(checkResponse) Then
                If checkResponse.Contains(StringTable.GetString(119570)) Then
                    ' Index "1" is added at the front only when this check matches and the walk
                    ' did not already find it.
                    If Not seenIndexes.Contains("1") Then
                        indexes = "1/" & indexes
                    End If
                End If
            End If

            If Not String.IsNullOrEmpty(indexes) Then
                ' Drops the trailing separator, so "1/2/" becomes "1/2".
                indexes = indexes.TrimEnd("/"c)
            End If
        Catch
            Return ""
        End Try

        Return indexes
    End Function
End Class
Public Class ResponseReader

    Private _result As String

    Sub New(ByVal host As String, ByVal community As String, ByVal port As Integer, ByRef queryClient As ValueResolver)
        ' The value is fetched once here; Result never queries again.
        _result = queryClient.GetValue(host, "1.3.6.1.4.1.641.2.1.5.2.4.1.1.2.1", community, port, False, True, False, False, ValueKinds.[Enum].None)
    End Sub

    Public ReadOnly Property Result() As String
        Get
            Return _result
        End Get
    End Property
End Class
