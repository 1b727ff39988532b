' Walks a device table through the resolver. For each row it reads five attribute codes by the
' row's index, turns them into text and adds the row's count into the inherited Cache under a key
' built from those texts. The constructor does all the work: it splits rows with GetField,
' translates codes with the five lookup functions, and may double the count before adding it. Rows
' with a blank family, scan mode, color or scan family text are left out. Any exception during the
' walk leaves Cache empty rather than partly filled.
Option Explicit On

Public Class RecordTableBuilder : Inherits RecordParser

  ''' <summary>
  ''' Address, community and timeout are passed unchanged to every GetValue call, so one resolver
  ''' and one target serve the whole walk.
  ''' </summary>
  Public Sub New(ByVal sAddress As String, ByVal sCommunity As String, ByVal iTimeout As Integer, ByRef oResolver As ValueResolver)

    ' Inherit
    MyBase.New(oResolver)

    ' Variables
    Dim sOid As String = ""
    Dim sRow As String = ""

    Try
      ' Carry out walk
      sOid = StringTable.GetString(45181)

      Do While sOid <> ""
        sRow = oResolver.GetValue(sAddress, sOid, sCommunity, iTimeout, False, True, True, False, ValueKinds.[Enum].None)
        ' The walk stops once sOid no longer starts with the starting prefix, or when it becomes
        ' empty.
        If Left(sOid, StringTable.GetString(45181).Length) <> StringTable.GetString(45181) Then Exit Do

        If sOid <> "" Then
          Dim iIndex As Integer
          Dim sFamily As String
          Dim sColor As String
          Dim sColorFamily As String
          Dim sScanFamily As String
          Dim sScanMode As String
          Dim sCount As String
          Dim iCount As Integer

          Dim iField As Short = 2
          ' Field 2 of the row, with two strings removed, must convert to an integer. If CInt
          ' fails, the Catch below discards everything collected so far.
          iIndex = CInt(GetField(sRow, iField, StringTable.GetString(45256)).Replace(StringTable.GetString(45259), "").Replace(StringTable.GetString(91), ""))

          ' Each attribute is read from its own fixed base string with the row index appended, so
          ' all five values come from the same row.
          sFamily = GetFamilyName(oResolver.GetValue(sAddress, StringTable.GetString(45336) & iIndex, sCommunity, iTimeout, False, True, False, False, ValueKinds.[Enum].None))

          sColor = GetColorIndicator(oResolver.GetValue(sAddress, StringTable.GetString(45413) & iIndex, sCommunity, iTimeout, False, True, False, False, ValueKinds.[Enum].None))

          sColorFamily = GetColorFamily(oResolver.GetValue(sAddress, StringTable.GetString(45490) & iIndex, sCommunity, iTimeout, False, True, False, False, ValueKinds.[Enum].None))

          sScanFamily = GetScanFamily(oResolver.GetValue(sAddress, StringTable.GetString(45567) & iIndex, sCommunity, iTimeout, False, True, False, False, ValueKinds.[Enum].None))

          sScanMode = GetScanMode(oResolver.GetValue(sAddress, StringTable.GetString(45644) & iIndex, sCommunity, iTimeout, False, True, False, False, ValueKinds.[Enum].None))

          iField = 4
          ' Field 4 holds the row's count. One string is replaced before Integer.TryParse, and
          ' rows whose count does not parse add nothing.
          sCount = GetField(sRow, iField, StringTable.GetString(45256)).Replace(StringTable.GetString(96), StringTable.GetString(99))

          If Integer.TryParse(sCount, iCount) Then
            If Not String.IsNullOrEmpty(sCount) Then

              ' The first doubling rule applies only when the color family exactly equals the text
              ' GetColorFamily returns for code "8" and the scan family starts with the text
              ' GetScanFamily returns for code "2".
              If sColorFamily.Equals(StringTable.GetString(44857)) Then
                If sScanFamily.StartsWith(StringTable.GetString(6775)) Then
                  iCount += iCount
                End If
              End If

              ' The second doubling rule is independent of the first and tests the texts
              ' GetColorIndicator returns for codes "20" and "2". If both rules apply, a count of
              ' 10 becomes 20 and then 40.
              If sColor.StartsWith(StringTable.GetString(2070)) OrElse sColor.StartsWith(StringTable.GetString(44388)) Then
                iCount += iCount
              End If

              ' Dont add if any of the components are blank
              If Not String.IsNullOrEmpty(sFamily) Then
                ' GetScanMode and GetScanFamily return an empty string for unknown codes, so such
                ' rows are dropped here. GetFamilyName and GetColorIndicator instead return a
                ' fallback text with the code appended.
                If Not String.IsNullOrEmpty(sScanMode) Then
                  If Not String.IsNullOrEmpty(sColor) Then
                    If Not String.IsNullOrEmpty(sScanFamily) Then
                      ' Ok, add item now
                      Dim sKey As String = sFamily & sScanMode & StringTable.GetString(99) & sColor & StringTable.GetString(99) & sScanFamily
                      ' Counts are stored as strings and summed on repeats. Counts of 5 and then 7
                      ' under one key leave "12".
                      If Me.Cache.ContainsKey(sKey) Then
                        Me.Cache(sKey) = CStr(CInt(Me.Cache(sKey)) + iCount)
                      Else
                        Me.Cache.Add(sKey, CStr(iCount))
                      End If
                    End If
                  End If
                End If
              End If

            End If
          End If
        End If
      Loop

    Catch
      ' Any failure replaces Cache with a new empty dictionary, so callers never see a partly
      ' built table.
      Cache = New Dictionary(Of String, String)
    End Try
  End Sub

  ''' <summary>
  ''' Maps the family code to text. An unmatched code yields a fixed prefix plus the raw code, so an
  ''' unknown value still gives a separate key.
  ''' </summary>
  Private Function GetFamilyName(ByVal sCode As String) As String

    Dim sResult As String = ""
    Dim sValue As String = sCode

    If sValue = "1" Then
      sResult = StringTable.GetString(10642)
    ElseIf sValue = "2" Then
      sResult = StringTable.GetString(10629)
    ElseIf sValue = "3" Then
      sResult = StringTable.GetString(10095)
    ElseIf sValue = "4" Then
      sResult = StringTable.GetString(44259)
    ElseIf sValue = "5" Then
      sResult = StringTable.GetString(10086)
    ElseIf sValue = "6" Then
      sResult = StringTable.GetString(44272)
    ElseIf sValue = "11" Then
      sResult = StringTable.GetString(44285)
    ElseIf sValue = "12" Then
      sResult = StringTable.GetString(44308)
    ElseIf sValue = "21" Then
      sResult = StringTable.GetString(44337)
    Else
      sResult = StringTable.GetString(44362) & sCode
    End If
    Return sResult

  End Function

  ''' <summary>
  ''' Maps codes "1" to "32" to color text and uses the same prefix-plus-code fallback. The
  ''' constructor's second doubling rule tests the outputs for "2" and "20".
  ''' </summary>
  Private Function GetColorIndicator(ByVal sCode As String) As String

    Dim sResult As String = ""

    Dim sValue As String = sCode

    If sValue = "1" Then
      sResult = StringTable.GetString(44377)
    ElseIf sValue = "2" Then
      sResult = StringTable.GetString(44388)
    ElseIf sValue = "3" Then
      sResult = StringTable.GetString(44399)
    ElseIf sValue = "4" Then
      sResult = StringTable.GetString(44412)
    ElseIf sValue = "5" Then
      sResult = StringTable.GetString(2075)
    ElseIf sValue = "6" Then
      sResult = StringTable.GetString(44423)
    ElseIf sValue = "7" Then
      sResult = StringTable.GetString(44442)
    ElseIf sValue = "8" Then
      sResult = StringTable.GetString(44453)
    ElseIf sValue = "9" Then
      sResult = StringTable.GetString(44464)
    ElseIf sValue = "10" Then
      sResult = StringTable.GetString(44475)
    ElseIf sValue = "11" Then
      sResult = StringTable.GetString(44490)
    ElseIf sValue = "12" Then
      sResult = StringTable.GetString(44495)
    ElseIf sValue = "13" Then
      sResult = StringTable.GetString(44500)
    ElseIf sValue = "14" Then
      sResult = StringTable.GetString(44513)
    ElseIf sValue = "15" Then
      sResult = StringTable.GetString(44518)
    ElseIf sValue = "16" Then
      sResult = StringTable.GetString(38331)
    ElseIf sValue = "17" Then
      sResult = StringTable.GetString(44529)
    ElseIf sValue = "18" Then
      sResult = StringTable.GetString(44548)
    ElseIf sValue = "19" Then
      sResult = StringTable.GetString(44553)
    ElseIf sValue = "20" Then
      sResult = StringTable.GetString(2070)
    ElseIf sValue = "21" Then
      sResult = StringTable.GetString(44566)
    ElseIf sValue = "22" Then
      sResult = StringTable.GetString(44577)
    ElseIf sValue = "23" Then
      sResult = StringTable.GetString(44588)
    ElseIf sValue = "24" Then
      sResult = StringTable.GetString(44601)
    ElseIf sValue = "25" Then
      sResult = StringTable.GetString(44614)
    ElseIf sValue = "26" Then
      sResult = StringTable.GetString(44629)
    ElseIf sValue = "27" Then
      sResult = StringTable.GetString(44636)
    ElseIf sValue = "28" Then
      sResult = StringTable.GetString(44649)
    ElseIf sValue = "29" Then
      sResult = StringTable.GetString(44656)
    ElseIf sValue = "30" Then
      sResult = StringTable.GetString(44677)
    ElseIf sValue = "31" Then
      sResult = StringTable.GetString(44698)
    ElseIf sValue = "32" Then
      sResult = StringTable.GetString(44711)
    Else
      sResult = StringTable.GetString(44732) & sCode
    End If
    Return sResult

  End Function

  ''' <summary>
  ''' Maps color family codes, including "100". Its output for "8" is compared with Equals in the
  ''' constructor, so only an exact match triggers doubling.
  ''' </summary>
  Private Function GetColorFamily(ByVal sCode As String) As String

    Dim sResult As String = ""

    Dim sValue As String = sCode

    If sValue = "1" Then
      sResult = StringTable.GetString(11146)
    ElseIf sValue = "2" Then
      sResult = StringTable.GetString(44751)
    ElseIf sValue = "3" Then
      sResult = StringTable.GetString(44766)
    ElseIf sValue = "4" Then
      sResult = StringTable.GetString(44811)
    ElseIf sValue = "7" Then
      sResult = StringTable.GetString(44834)
    ElseIf sValue = "8" Then
      sResult = StringTable.GetString(44857)
    ElseIf sValue = "11" Then
      sResult = StringTable.GetString(44870)
    ElseIf sValue = "12" Then
      sResult = StringTable.GetString(44881)
    ElseIf sValue = "13" Then
      sResult = StringTable.GetString(44920)
    ElseIf sValue = "14" Then
      sResult = StringTable.GetString(44947)
    ElseIf sValue = "15" Then
      sResult = StringTable.GetString(44992)
    ElseIf sValue = "16" Then
      sResult = StringTable.GetString(45031)
    ElseIf sValue = "17" Then
      sResult = StringTable.GetString(9021)
    ElseIf sValue = "18" Then
      sResult = StringTable.GetString(45040)
    ElseIf sValue = "19" Then
      sResult = StringTable.GetString(45051)
    ElseIf sValue = "100" Then
      sResult = StringTable.GetString(45066)
    Else
      sResult = StringTable.GetString(45109) & sCode
    End If
    Return sResult

  End Function

  ''' <summary>
  ''' Only codes "1" to "3" produce text. Anything else returns an empty string, which makes the
  ''' constructor skip the row.
  ''' </summary>
  Private Function GetScanFamily(ByVal sCode As String) As String

    Dim sResult As String = ""
    Dim sValue As String = sCode

    If sValue = "1" Then
      sResult = StringTable.GetString(45118)
    ElseIf sValue = "2" Then
      sResult = StringTable.GetString(6775)
    ElseIf sValue = "3" Then
      sResult = StringTable.GetString(45133)
    End If

    Return sResult

  End Function

  ''' <summary>
  ''' Like GetScanFamily, any code other than "1" to "3" returns an empty string, and the row is
  ''' then not added.
  ''' </summary>
  Private Function GetScanMode(ByVal sCode As String) As String

    Dim sResult As String = ""
    Dim sValue As String = sCode

    If sValue = "1" Then
      sResult = StringTable.GetString(12861)
    ElseIf sValue = "2" Then
      sResult = StringTable.GetString(45158)
    ElseIf sValue = "3" Then
      sResult = StringTable.GetString(10521)
    End If

    Return sResult

  End Function


  ''' <summary>
  ''' Returns the 1-based iField-th piece of sText split on sDelimiter. For zero or a negative
  ''' iField it returns the first piece.
  ''' </summary>
  Private Function GetField(ByRef sText As String, ByRef iField As Short _
  , Optional ByRef sDelimiter As String = ";" _
  ) As String

    ' Any runtime error jumps to L0 and returns whatever GetField held at that moment, which is an
    ' empty string if nothing was assigned yet.
    On Error GoTo L0

    GetField = ""
    Dim iStart As Short = 1
    Dim iPos As Short

    If iField > 0 Then
      iPos = 0
      iStart = 1
      ' Each pass moves past one delimiter. For "a;b;c" with iField 2, pass 1 gives "a" with
      ' iStart 3, and pass 2 finds ";" at 4 and gives "b".
      For iLoop As Short = 1 To iField
        iPos = InStr(iStart, sText, sDelimiter)
        If iPos = 0 Then
          ' With no delimiter left, the rest of the text is the field. Because iStart then moves
          ' past the end, later passes return "", so asking for field 5 of "a;b" gives "".
          GetField = Mid(sText, iStart, Len(sText))
          iStart = Len(sText) + 1
        Else
          GetField = Mid(sText, iStart, iPos - iStart)
          iStart = iPos + 1
        End If
      Next
    Else
      ' When iField is not positive, a single split returns everything before the first delimiter,
      ' or the whole text if there is none.
      iPos = InStr(iStart, sText, sDelimiter)
      If iPos = 0 Then
        GetField = Mid(sText, iStart, Len(sText))
        iStart = Len(sText) + 1
      Else
        GetField = Mid(sText, iStart, iPos - iStart)
        iStart = iPos + 1
      End If
    End If

L0:
  End Function

End Class
