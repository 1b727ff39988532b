' Queries a device over SNMP through Parser.funcSnmpGet and turns the raw replies into report
' text, using StringTable entries for every OID, delimiter and marker. FindValue, FindValues and
' FindAllValues each query a fixed OID and take the fourth delimited field of the reply with
' GetToken. FindValue stops at the first field that holds one of two markers, while the other two
' collect fields into a growing array. FormatEntry chains up to three queries into a one-line
' description, and ExtractAfter and MapLabel are text helpers. Errors are swallowed in every
' method, which then returns an empty or partial result or the input label.
Option Strict Off
Option Explicit On

Partial Public Class ReportBuilder2

#Region "SNMP Helpers"
    ''' <summary>
    ''' Returns the uppercased, trimmed text of the first reply field that contains either marker,
    ''' with the marker removed.
    ''' </summary>
    Public Function FindValue(ByVal sAddress As String, ByVal sCommunity As String, ByVal iRetries As Integer) As String
        Dim sOid As String
        Dim sResponse As String
        Dim sFieldTemp As String

        Try
            ' Set first so that a thrown error, caught below, yields an empty string.
            FindValue = ""
            ' Walk the subtree until the returned OID leaves it
            sOid = StringTable.GetString(80189)

            While sOid <> ""
                sResponse = Parser.funcSnmpGet(sAddress, sOid, sCommunity, iRetries, False, False, True, False, Nothing)

                If Left(sOid, Len(StringTable.GetString(80189))) <> StringTable.GetString(80189) Then
                    sOid = ""
                End If

                If sOid <> "" Then
                    sFieldTemp = GetToken(sResponse, 4, StringTable.GetString(45256))

                    ' The test runs on an uppercased copy, so the field's own letter case does not
                    ' matter, and the first marker is tried before the second.
                    If InStr(Trim(UCase(sFieldTemp)), StringTable.GetString(80248)) > 0 Then
                        sFieldTemp = UCase(sFieldTemp)
                        ' The fourth argument of Replace is the start position, and the count is
                        ' left at its default, so every occurrence of the marker is removed, not
                        ' just the first.
                        sFieldTemp = Replace(sFieldTemp, StringTable.GetString(80248), "", 1)
                        sFieldTemp = Trim(sFieldTemp)
                        FindValue = sFieldTemp
                        Exit Function
                    ElseIf InStr(Trim(UCase(sFieldTemp)), StringTable.GetString(80283)) > 0 Then
                        sFieldTemp = UCase(sFieldTemp)
                        sFieldTemp = Replace(sFieldTemp, StringTable.GetString(80283), "", 1)
                        sFieldTemp = Trim(sFieldTemp)
                        FindValue = sFieldTemp
                        Exit Function
                    End If
                End If
            End While
        Catch
            FindValue = ""
        End Try
    End Function

    ''' <summary>
    ''' Collects the fourth field of each reply into an array and strips from it a prefix read from
    ''' the device beforehand.
    ''' </summary>
    Public Function FindValues(ByVal sAddress As String, ByVal sCommunity As String, ByVal iRetries As Integer) As String()
        Dim sValues() As String
        Dim sOid As String
        Dim sResponse As String

        Try
            Dim X As Integer = 0
            sValues = New String() {""}
            Dim sPrefix As String
            ' The prefix is read once, before the loop, with the seventh flag False, unlike the
            ' loop's query, and its text is removed from each collected value.
            sPrefix = Parser.funcSnmpGet(sAddress, StringTable.GetString(80320), sCommunity, iRetries, False, False, False, False, Nothing)

            ' Walk the subtree until the returned OID leaves it
            sOid = StringTable.GetString(80391)

            While sOid <> ""
                sResponse = Parser.funcSnmpGet(sAddress, sOid, sCommunity, iRetries, False, False, True, False, Nothing)

                If Left(sOid, Len(StringTable.GetString(80391))) <> StringTable.GetString(80391) Then
                    sOid = ""
                End If

                If sOid <> "" Then
                    ' ReDim Preserve grows the array by one slot and keeps earlier values, and X
                    ' is the next free index, so after three replies the array holds indexes 0 to
                    ' 2.
                    ReDim Preserve sValues(X)

                    sValues(X) = GetToken(sResponse, 4, StringTable.GetString(45256))

                    sValues(X) = Replace(sValues(X), sPrefix, "")
                    X = X + 1
                End If
            End While
        Catch
            ' On any error the values gathered so far are dropped, and the single empty string
            ' returned has the same shape as a result with nothing collected.
            sValues = New String() {""}
        End Try
        Return sValues
    End Function

    ''' <summary>
    ''' Works like FindValues on a different OID, but keeps each fourth field unchanged, with no
    ''' prefix stripped.
    ''' </summary>
    Public Function FindAllValues(ByVal sAddress As String, ByVal sCommunity As String, ByVal iRetries As Integer) As String()
        Dim sValues() As String
        Dim sOid As String
        Dim sResponse As String

        Try
            Dim X As Integer = 0
            sValues = New String() {""}

            ' Walk the subtree until the returned OID leaves it
            sOid = StringTable.GetString(80458)

            While sOid <> ""
                sResponse = Parser.funcSnmpGet(sAddress, sOid, sCommunity, iRetries, False, False, True, False, Nothing)

                If Left(sOid, Len(StringTable.GetString(80458))) <> StringTable.GetString(80458) Then
                    sOid = ""
                End If

                If sOid <> "" Then
                    ReDim Preserve sValues(X)

                    sValues(X) = GetToken(sResponse, 4, StringTable.GetString(45256))
                    X = X + 1
                End If
            End While
        Catch
            sValues = New String() {""}
        End Try
        Return sValues
    End Function

    Public Function FormatEntry(ByVal sResult As String, ByRef sAddress As String, Optional ByRef sCommunity As String = "public", Optional ByVal iRetries As Integer = 50) As String
        Dim sTemp As String

        FormatEntry = ""
        On Error GoTo LocalError
        ' The authentication string picks which of two queries supplies the name and contact.
        Dim sAuth As String = Parser.funcGetAuthentication(sResult)
        Dim sName As String = ""
        Dim sContact As String = ""

        If sAuth = StringTable.GetString(80525) Then
            sTemp = Parser.funcSnmpGet(sAddress, StringTable.GetString(80540), sCommunity, iRetries, False, False, False, False, Nothing)
            If sTemp <> "" Then
                sName = Trim(Replace(GetToken(sTemp, 1, StringTable.GetString(23677)), StringTable.GetString(80595), ""))
                sContact = Trim(Replace(GetToken(sTemp, 3, StringTable.GetString(23677)), StringTable.GetString(80604), ""))
            End If
        Else
            sTemp = Parser.funcSnmpGet(sAddress, StringTable.GetString(80613), sCommunity, iRetries, False, False, False, False, Nothing)
            If sTemp = "" Then
                ' With no reply, the raw result becomes the name only when it is longer than five
                ' characters, and it is cut to 30.
                If Len(sResult) > 5 Then
                    sName = Left(sResult, 30)
                End If
            Else
                sName = StringTable.GetString(68199)
                sContact = StringTable.GetString(80676)
                If InStr(LCase(sTemp), StringTable.GetString(80695)) > 0 Then
                    sContact = Trim(Replace(UCase(sTemp), StringTable.GetString(80708), ""))
                ElseIf UCase(Left(sTemp, 8)) = StringTable.GetString(80735) Then
                    sContact = StringTable.GetString(80752)
                End If
            End If
        End If

        ' The name only gates output: it never appears in the returned text.
        If sName <> "" Then
            If Trim(sAuth & sContact) = "" Then
                FormatEntry = ""
            Else
                ' At most the first ten characters of the authentication string are used.
                FormatEntry = StringTable.GetString(67523) & Left(sAuth, 10) & StringTable.GetString(96) & sContact & StringTable.GetString(80789)
            End If
            ' This third query's third field is appended even when the result was left empty just
            ' above.
            sTemp = Parser.funcSnmpGet(sAddress, StringTable.GetString(70083), sCommunity, iRetries, False, False, False, False, Nothing)
            If Trim(sTemp) <> "" Then
                sTemp = GetToken(sTemp, 3, StringTable.GetString(23677))
                sTemp = Replace(UCase(sTemp), StringTable.GetString(70498), "")
                sTemp = Replace(sTemp, StringTable.GetString(80604), "")
                If sTemp <> "" Then
                    FormatEntry = FormatEntry & sTemp
                End If
            End If
        End If
' Any runtime error jumps here, and the function returns whatever text was built so far.
LocalError:
    End Function

    ''' <summary>
    ''' Finds the key, then returns the text between the first delimiter after it and the next
    ''' second-type delimiter.
    ''' </summary>
    Public Function ExtractAfter(ByRef sText As String, ByRef sKey As String) As String
        ExtractAfter = ""
        On Error GoTo LocalError
        ' Only the text is uppercased, so a key containing lowercase letters never matches, and a
        ' position past 32767 overflows CShort and returns an empty string.
        Dim iPos As Short = CShort(InStr(UCase(sText), sKey))
        If iPos > 0 Then
            ' For a 20-character text with the key at position 5, this keeps the last 16
            ' characters, starting at the key.
            Dim sTemp As String = Right(sText, Len(sText) - (iPos - 1))
            sTemp = GetToken(sTemp, 2, StringTable.GetString(35317))
            sTemp = GetToken(sTemp, 1, StringTable.GetString(23677))
            ExtractAfter = sTemp
        End If
LocalError:
    End Function

    ''' <summary>
    ''' Returns the 1-based field number iField of sText split on sDelimiter, or the first field
    ''' when iField is zero or negative.
    ''' </summary>
    Public Function GetToken(ByRef sText As String, ByRef iField As Short, Optional ByRef sDelimiter As String = ";") As String
        On Error GoTo LocalError
        GetToken = ""
        Dim iStart As Short = 1
        Dim iPos As Short
        If iField > 0 Then
            iPos = 0
            iStart = 1
            For iIndex As Short = 1 To iField
                ' Each pass moves iStart past the next delimiter: for "a;b;c" and field 2, pass 1
                ' finds ";" at 2 and yields "a" with iStart 3, and pass 2 finds ";" at 4 and
                ' yields "b".
                iPos = CShort(InStr(iStart, sText, sDelimiter))
                If iPos = 0 Then
                    GetToken = Mid(sText, iStart, Len(sText))
                    ' Moving iStart past the end makes later passes return empty text, so asking
                    ' for field 5 of "a;b" gives "".
                    iStart = CShort(Len(sText) + 1)
                Else
                    GetToken = Mid(sText, iStart, iPos - iStart)
                    iStart = CShort(iPos + 1)
                End If
            Next
        Else
            iPos = CShort(InStr(iStart, sText, sDelimiter))
            If iPos = 0 Then
                GetToken = Mid(sText, iStart, Len(sText))
                iStart = CShort(Len(sText) + 1)
            Else
                GetToken = Mid(sText, iStart, iPos - iStart)
                iStart = CShort(iPos + 1)
            End If
        End If
LocalError:
    End Function

    ''' <summary>
    ''' Maps a trimmed, uppercased label onto one of six replacement texts.
    ''' </summary>
    Public Function MapLabel(ByVal sLabel As String) As String
        On Error GoTo LocalError
        Dim sKey As String = UCase(Trim(sLabel))
        Select Case sKey
            Case StringTable.GetString(9002)
                Return StringTable.GetString(26999)
            Case StringTable.GetString(9005)
                Return StringTable.GetString(26984)
            Case StringTable.GetString(21309)
                Return StringTable.GetString(80794)
            Case StringTable.GetString(12806)
                Return StringTable.GetString(80813)
            Case StringTable.GetString(23391)
                Return StringTable.GetString(80828)
            Case StringTable.GetString(23394)
                Return StringTable.GetString(80855)
            Case Else
                ' Unmatched labels, and errors, return the original label untrimmed and in its
                ' original case.
                Return sLabel
        End Select
LocalError:
        Return sLabel
    End Function

#End Region
End Class
