' Classifies device text by comparing it with lists of strings fetched from StringTable, and
' checks integer codes against an allow list of EngineType values. Every method is Shared and
' stateless, rebuilding its lookup lists on each call. FindCategory and GetLabel use the same four
' category keys, and GetLabel's default ordering matches the order in which FindCategory registers
' them. CountKnownCodes parses text and delegates each number to IsKnownCode.
Imports System.IO
Imports DalmeBex.DCA.Common.Enumerations.EngineTypes

Public Class ClassifierUtils

    ''' <summary>
    ''' Determines the device's manufacturer
    ''' </summary>
    Public Shared Function FindCategory(ByVal value As String, ByVal extended As Boolean) As String

        ' Null or empty input returns the same empty string as no match.
        If String.IsNullOrEmpty(value) Then Return ""
        Try
            ' Only the input is uppercased and List.Contains is case-sensitive, so list entries
            ' match only if the string table stores them in upper case.
            Dim categories As New Dictionary(Of String, List(Of String))

            categories.Add(StringTable.GetString(1767), New List(Of String)(New String() _
            {StringTable.GetString(1767), _
            StringTable.GetString(120606), _
            StringTable.GetString(120615), _
            StringTable.GetString(120626), StringTable.GetString(120645), _
            StringTable.GetString(120680), StringTable.GetString(120695), _
            StringTable.GetString(120708), StringTable.GetString(120719), StringTable.GetString(120730)}))


            ' The other three categories are registered only in extended mode.
            If extended = True Then
                categories.Add(StringTable.GetString(1778), New List(Of String)(New String() _
                {StringTable.GetString(1778), _
                StringTable.GetString(120739), _
                StringTable.GetString(120772), _
                StringTable.GetString(120783), _
                StringTable.GetString(120792)}))

                categories.Add(StringTable.GetString(1787), New List(Of String)(New String() _
                {StringTable.GetString(1787), _
                StringTable.GetString(120803)}))

                categories.Add(StringTable.GetString(1802), New List(Of String)(New String() _
                {StringTable.GetString(1802), _
                StringTable.GetString(120842), _
                StringTable.GetString(120853), _
                StringTable.GetString(120866), StringTable.GetString(120903), _
                StringTable.GetString(120912), StringTable.GetString(120921), _
                StringTable.GetString(120938), StringTable.GetString(120951)}))
            End If

            ' Each category is tried as a whole-value match first, then word by word: a two-word
            ' input matches if either word, split on single spaces, equals an entry.
            For Each kvp As KeyValuePair(Of String, List(Of String)) In categories
                If kvp.Value.Contains(value.ToUpper) Then Return kvp.Key
                For Each opt As String In kvp.Value
                    Dim aryComp As New List(Of String)(value.ToUpper.Split(" "c))
                    If aryComp IsNot Nothing AndAlso aryComp.Count > 0 AndAlso aryComp.Contains(opt) Then
                        Return kvp.Key
                    End If
                Next
            Next
        Catch ex As Exception
            'error
        End Try

        ' Reached on no match and after any exception, such as Dictionary.Add throwing when two
        ' category keys resolve to the same text.
        Return ""
    End Function

    Public Shared Function GetLabel(ByVal vendor As String, ByVal description As String, ByVal index As Integer, ByVal extended As Boolean) As String
        Dim aryManu As String() = New String() {StringTable.GetString(1767), StringTable.GetString(1778), StringTable.GetString(1787), StringTable.GetString(1802)}
        ' This ordering rotates the first by one and moves the base key last: index 0 yields the
        ' 1778 text for the matching vendor and the 1767 text for any other.
        Dim aryRicoh As String() = New String() {StringTable.GetString(1778), StringTable.GetString(1787), StringTable.GetString(1802), StringTable.GetString(1767)}

        Dim sDisplay As String = String.Empty
        ' Only the upper bound is tested, so in extended mode callers must pass an index from 0 to
        ' 3.
        If index <= 3 And extended Then
            sDisplay = If(vendor = StringTable.GetString(70155), aryRicoh(index), aryManu(index))
        ElseIf index = 0 And extended = False Then
            sDisplay = StringTable.GetString(1767)
        Else
            ' Higher indexes, and any nonzero index without extended mode, fall back to the
            ' description with one string-table text replaced by another; null or empty gives an
            ' empty label.
            sDisplay = If(String.IsNullOrEmpty(description), "", description.Replace(StringTable.GetString(23677), StringTable.GetString(96)))
        End If

        Return sDisplay
    End Function

    Public Shared Function IsKnownCode(ByVal code As Integer, Optional ByVal includeServerTypes As Boolean = True) As Boolean
        Dim lstAllowGroup As New List(Of Integer)

        With lstAllowGroup
            ' Without includeServerTypes the allow list shrinks from nine types to seven.
            If includeServerTypes = True Then
                'server don't have these engine types
                .Add(EngineType.Type0)
                .Add(EngineType.Type1)
            End If

            .Add(EngineType.Type3)
            .Add(EngineType.Type5)
            .Add(EngineType.Type6)
            .Add(EngineType.Type7)
            .Add(EngineType.Type12)
            .Add(EngineType.Type13)
            .Add(EngineType.Type21)
        End With

        Return lstAllowGroup.Contains(code)
    End Function

    Public Shared Function CountKnownCodes(ByVal codes As List(Of String), Optional ByVal includeServerTypes As Boolean = True) As Integer
        Dim iReturn As Integer = 0

        ' Unparseable entries are skipped and duplicates are counted once per occurrence; a null
        ' list throws.
        For Each strInt As String In codes
            Dim iResult As Integer
            If Integer.TryParse(strInt, iResult) Then
                If IsKnownCode(iResult, includeServerTypes) Then
                    iReturn += 1
                End If
            End If
        Next

        Return iReturn
    End Function

    ''' <summary>
    ''' Determine if device is allowed
    ''' </summary>
    Public Shared Function IsEligible(ByVal vendor As String, ByVal path As PathResolver, ByVal identifier As String) As Boolean
        'do not allow backend
        If vendor.Trim.ToUpper = StringTable.GetString(76478) OrElse _
            path.Segments.Contains(StringTable.GetString(120958)) OrElse _
            identifier.ToUpper.Contains(StringTable.GetString(3815)) Then

            'do nothing
            Return False
        End If

        'allow
        Return True
    End Function

    Public Shared Function ContainsKeyword(ByVal identifier As String) As Boolean
        Dim lstMIB As New List(Of String)

        With lstMIB
            .Add(StringTable.GetString(120969))
            .Add(StringTable.GetString(8764))
            .Add(StringTable.GetString(8795))
            .Add(StringTable.GetString(8824))
            .Add(StringTable.GetString(121000))
            .Add(StringTable.GetString(121031))
        End With

        'parse MIB
        For Each strMIB As String In lstMIB
            ' Both sides are uppercased, so unlike FindCategory this is a case-insensitive
            ' substring test; a null identifier throws because nothing catches it.
            If identifier.ToUpper.Contains(strMIB.ToUpper) Then Return True
        Next

        'default
        Return False
    End Function

End Class
