' Three RecordParser subclasses query a device through the passed ValueResolver inside their
' constructors and store labelled results in the inherited Cache, so each object is fully
' populated once New returns. PrinterInfoParser first reads a description value. If that value is
' non-empty, it fetches a fixed set of values one at a time. Otherwise it walks a subtree and
' pulls key/value pairs out of the returned text with regular expressions. PrinterStatusDecoder
' turns one numeric status into a name from its private enum, and PrinterModelQuery stores a
' single value. Each constructor calls MyBase.New(resolver) before touching Cache.
Imports System.Text.RegularExpressions

Public Class PrinterInfoParser
    Inherits RecordParser

    Public Sub New(ByVal model As String, ByVal ipAddress As String, ByVal community As String, ByVal timeout As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        ' The description decides the path: a non-empty result selects the fixed fetches below,
        ' while empty or Nothing falls through to the walk.
        Dim description As String = resolver.GetValue(ipAddress, StringTable.GetString(43018), community, timeout, False, False, False, False, ValueKinds.[Enum].None)
        If Not String.IsNullOrEmpty(description) Then
            ' All labels and query strings come from StringTable, and every fetch reuses the same
            ' address, community and timeout.
            Cache.Add(StringTable.GetString(43081), resolver.GetValue(ipAddress, StringTable.GetString(43086), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(43147), resolver.GetValue(ipAddress, StringTable.GetString(43154), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            ' The description already read is stored here directly rather than being fetched a
            ' second time.
            Cache.Add(StringTable.GetString(37823), description)
            Cache.Add(StringTable.GetString(43217), resolver.GetValue(ipAddress, StringTable.GetString(43224), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(43287), resolver.GetValue(ipAddress, StringTable.GetString(43298), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(35543), resolver.GetValue(ipAddress, StringTable.GetString(43361), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(36081), resolver.GetValue(ipAddress, StringTable.GetString(43424), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(10086), resolver.GetValue(ipAddress, StringTable.GetString(43487), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(43550), resolver.GetValue(ipAddress, StringTable.GetString(43563), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(35931), resolver.GetValue(ipAddress, StringTable.GetString(43626), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(43689), resolver.GetValue(ipAddress, StringTable.GetString(43702), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(43765), resolver.GetValue(ipAddress, StringTable.GetString(43786), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(43849), resolver.GetValue(ipAddress, StringTable.GetString(43856), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            Cache.Add(StringTable.GetString(43919), resolver.GetValue(ipAddress, StringTable.GetString(43932), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
            ' Returning here keeps the two paths apart, so the Cache is never filled by both.
            Return
        End If

        ' A Nothing result skips the block below and leaves the Cache empty.
        Dim values As Dictionary(Of String, String) = resolver.WalkValues(ipAddress, StringTable.GetString(43995), "", community, timeout, True, False)
        Dim key As String
        Dim value As String
        Dim match As Match
        Dim modelPattern As Regex
        Dim valuePattern As Regex
        Dim cleanupPattern As Regex
        If values IsNot Nothing Then
            ' The model is escaped so that characters such as '.' or '+' in a model name match
            ' literally between the two pattern pieces.
            modelPattern = New Regex(StringTable.GetString(44040) & Regex.Escape(model) & StringTable.GetString(44043), RegexOptions.IgnoreCase)
            valuePattern = New Regex(StringTable.GetString(44050), RegexOptions.IgnoreCase)
            cleanupPattern = New Regex(StringTable.GetString(44099), RegexOptions.IgnoreCase)
            For Each entry As KeyValuePair(Of String, String) In values
                ' The model text is removed from each walked value before searching, and the
                ' remainder is trimmed.
                value = Trim(modelPattern.Replace(entry.Value, ""))
                match = valuePattern.Match(value)
                If match.Success Then
                    ' An entry is skipped when the match starts at position 0, because no text
                    ' precedes it to form a key. Left takes Index - 1 characters, which drops the
                    ' one before the match. If a match began at index 6 of "Pages 1234", the key
                    ' would be "Pages". A match at index 1 gives an empty key.
                    If match.Index > 0 Then
                        key = cleanupPattern.Replace(Left(value, match.Index - 1), "")
                        ' Groups(0) is the whole matched text, not a sub-group.
                        Cache.Add(key, match.Groups(0).ToString())
                    End If
                End If
            Next
        End If
    End Sub
End Class

Public Class PrinterStatusDecoder
    Inherits RecordParser

    Public Sub New(ByVal ipAddress As String, ByVal community As String, ByVal timeout As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        Dim status As Integer
        ' Only a response that parses as an Integer is decoded, so empty or non-numeric text adds
        ' nothing.
        If Integer.TryParse(resolver.GetValue(ipAddress, StringTable.GetString(44128), community, timeout, False, True, False, False, ValueKinds.[Enum].None), status) Then
            ' The status must equal a member exactly; values are not split into bits. For example,
            ' 5 matches no member, and nothing is cached.
            For Each flag As Integer In [Enum].GetValues(GetType(printerSta_Enum))
                If status = flag Then
                    ' The member equal to the status adds its entry under the label, so one
                    ' status gives at most one name.
                    Cache.Add(StringTable.GetString(44185), [Enum].GetName(GetType(printerSta_Enum), flag))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Members fall in the ranges 1–4, 65–72, 129–134, 257–261, 513–517 and 1025–1034. Their names
    ''' are cached exactly as spelled, so renaming a member changes the stored text.
    ''' </summary>
    Private Enum printerSta_Enum As Integer
        offlinekey = 1
        warmuperr = 2
        printing = 3
        powersave = 4
        fusererr = 65
        scannererror = 66
        hwerr = 67
        coveropen = 68
        nodev = 69
        engtesterr = 70
        tonerempty = 71
        invalidcartridg = 72
        tonerlow = 129
        banderr = 130
        serialerr = 131
        memfull = 132
        outbinfull = 133
        hightemperr = 134
        paperjam0 = 257
        paperjam1 = 258
        paperjam2 = 259
        dpaperjam1 = 260
        dpaperjam2 = 261
        onestpaperempty = 513
        mppaperempty = 514
        optpaperempry = 515
        op2paperempry = 516
        manualempty = 517
        onestpapermismatch = 1025
        mppapermismatch = 1026
        optpapermismatch = 1027
        op2papermismatch = 1028
        manualmismach = 1029
        manualload = 1030
        tray2open = 1031
        tray3open = 1032
        readcloset2 = 1033
        readcloset3 = 1034
    End Enum
End Class

Public Class PrinterModelQuery
    Inherits RecordParser

    Public Sub New(ByVal ipAddress As String, ByVal community As String, ByVal timeout As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        ' The result is stored without any empty check, so whatever GetValue returns becomes the
        ' cached value.
        Cache.Add(StringTable.GetString(169), resolver.GetValue(ipAddress, StringTable.GetString(44198), community, timeout, False, False, False, False, ValueKinds.[Enum].None))
    End Sub
End Class
