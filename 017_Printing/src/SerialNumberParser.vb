''' <summary>
''' Pulls a serial-number-like token out of a delimited status string. It deletes every uppercase
''' "K", treats "|" and "!" as commas, and splits the result into fields. A 7-character field made
''' only of ASCII letters and digits is kept if it is the second such field or the final field; any
''' other field clears the pick. For example, "K1234567" becomes "1234567". If nothing is kept, the
''' first 8-character alphanumeric field is used instead. The result is uppercased with "NREP" and
''' "JAMS" removed, and any exception returns "".
''' </summary>
Public Class SerialNumberParser
    Public Shared Function ExtractSerialNumber(ByVal val As String) As String
        Try
            val = Replace(val, "K", "")

            val = Replace(val, "|", ",")
            val = Replace(val, "!", ",")
            Dim i As Int16
            Dim intDataCount As Int16
            intDataCount = 0
            Dim str As String = ""
            Dim c() As String = Nothing
            c = Split(val, ",")

            If Not c Is Nothing AndAlso c.Length > 0 Then
                For i = 0 To UBound(c)
                    If Len(c(i)) = 7 Then
                        If CheckString(c(i)) Then
                            intDataCount += 1
                            If (c(i) <> "NREP" Or c(i) <> "JAMS") Then
                                str = c(i)
                                If intDataCount > 1 Then
                                    Exit For
                                End If
                            End If
                        Else
                            str = ""
                        End If
                    Else
                        str = ""
                    End If

                Next

                str = Replace(UCase(str), "NREP", "")
                str = Replace(UCase(str), "JAMS", "")
                If str = "" Then
                    For i = 0 To UBound(c)
                        If Len(c(i)) = 8 Then
                            If CheckString(c(i)) Then
                                str = c(i)
                                Exit For
                            Else
                                str = ""
                            End If
                        Else
                            str = ""
                        End If
                    Next
                End If
            Else
                str = ""
            End If
            str = Replace(UCase(str), "NREP", "")
            str = Replace(UCase(str), "JAMS", "")
            Return str
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Shared Function CheckString(ByVal s As String) As Boolean
        Dim blResult As Boolean = True
        Dim ss As Short
        Dim x As Short

        For ss = 1 To Len(s)
            x = Asc(Mid(s, ss, 1))
            If (x >= Asc("0") And x <= Asc("9")) Or _
               (x >= Asc("A") And x <= Asc("Z")) Or _
               (x >= Asc("a") And x <= Asc("z")) Then
                blResult = True
            Else
                blResult = False
                Exit For

            End If
        Next ss
        Return blResult
    End Function
End Class
