' Post-processes scan results held as dictionaries that map string-table keys to lists of strings.
' FillMissingValues adds default companion entries and merges several separate address-part keys
' into one formatted entry built by FormatHostAddress. ApplyDerivedValues collapses chosen lists
' into single joined strings, drops empty ones and computes a percentage entry from two counts.
' ParseRecords and ReadLabelValue each build a small dictionary from one raw string: the first
' through a label record reader and FindLabelForValue, the second through the instance's label
' lookup and per-info label tables. Both post-processing methods modify the dictionary they are
' given and return that same instance.
Imports DalmeBex.DCA.Helpers.DeviceCommands
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.ScanEngine.Local
Imports System.Text
Imports DeviceAccessor
Imports DalmeBex.Common.Extensions
Imports System.ComponentModel

Partial Public Class AgentScanner : Implements IDisposable


#Region "Variables and sub-classes"


#End Region

#Region "Methods"

    ''' <summary>
    ''' For each of four source and companion key pairs, adds the companion with the single value
    ''' 100 only when the source's joined value is non-empty and the companion is absent, so an
    ''' existing companion is never overwritten.
    ''' </summary>
    Private Function FillMissingValues(ByVal values As Dictionary(Of String, List(Of String))) As Dictionary(Of String, List(Of String))
        If values.ContainsKey(StringTable.GetString(3385)) AndAlso Not values.ContainsKey(StringTable.GetString(4392)) Then
            ' The joined string only serves as an emptiness test; it is not stored.
            Dim bsVal As String = JoinValues(values(StringTable.GetString(3385)), False, False)
            If Not String.IsNullOrEmpty(bsVal) Then
                values.Add(StringTable.GetString(4392), New List(Of String) From {100})
            End If
        End If
        If values.ContainsKey(StringTable.GetString(3674)) AndAlso Not values.ContainsKey(StringTable.GetString(4577)) Then
            Dim bsVal As String = JoinValues(values(StringTable.GetString(3674)), False, False)
            If Not String.IsNullOrEmpty(bsVal) Then
                values.Add(StringTable.GetString(4577), New List(Of String) From {100})
            End If
        End If
        If values.ContainsKey(StringTable.GetString(3910)) AndAlso Not values.ContainsKey(StringTable.GetString(4760)) Then
            Dim bsVal As String = JoinValues(values(StringTable.GetString(3910)), False, False)
            If Not String.IsNullOrEmpty(bsVal) Then
                values.Add(StringTable.GetString(4760), New List(Of String) From {100})
            End If
        End If
        If values.ContainsKey(StringTable.GetString(4152)) AndAlso Not values.ContainsKey(StringTable.GetString(4949)) Then
            Dim bsVal As String = JoinValues(values(StringTable.GetString(4152)), False, False)
            If Not String.IsNullOrEmpty(bsVal) Then
                values.Add(StringTable.GetString(4949), New List(Of String) From {100})
            End If
        End If
        ' FormatHostAddress reads the address-part keys, so it must run before they are removed
        ' below. The result is appended to any existing list under the target key, keeping earlier
        ' addresses, and it is added even when it is an empty string.
        If values.ContainsKey(StringTable.GetString(6304)) Then
            Dim hostAddress As String = FormatHostAddress(values)
            If values.ContainsKey(StringTable.GetString(9080)) Then
                values(StringTable.GetString(9080)).Add(hostAddress)
            Else
                values.Add(StringTable.GetString(9080), New List(Of String) From {hostAddress})
            End If
            ' Dictionary.Remove returns False for an absent key, so the parts that were never
            ' present need no check.
            values.Remove(StringTable.GetString(6304))
            values.Remove(StringTable.GetString(6402))
            values.Remove(StringTable.GetString(6516))
            values.Remove(StringTable.GetString(6630))
            values.Remove(StringTable.GetString(6728))
            values.Remove(StringTable.GetString(6836))
            values.Remove(StringTable.GetString(6940))
            values.Remove(StringTable.GetString(7036))
        End If
        Return values
    End Function

    ''' <summary>
    ''' Replaces each listed key's values with one joined string. An empty join removes the key,
    ''' except for the first key, which is then left unchanged. Four of the keys also get a fixed
    ''' suffix appended. Finally two count keys are consumed to produce a percentage entry.
    ''' </summary>
    Private Function ApplyDerivedValues(ByVal values As Dictionary(Of String, List(Of String))) As Dictionary(Of String, List(Of String))
        If values.ContainsKey(StringTable.GetString(1695)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(1695)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(1695)) = New List(Of String) From {mW}
            End If
        End If
        If values.ContainsKey(StringTable.GetString(7194)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(7194)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(7194)) = New List(Of String) From {mW & StringTable.GetString(9117)}
            Else
                values.Remove(StringTable.GetString(7194))
            End If
        End If
        If values.ContainsKey(StringTable.GetString(7337)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(7337)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(7337)) = New List(Of String) From {mW & StringTable.GetString(9117)}
            Else
                values.Remove(StringTable.GetString(7337))
            End If
        End If
        If values.ContainsKey(StringTable.GetString(7433)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(7433)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(7433)) = New List(Of String) From {mW & StringTable.GetString(9117)}
            Else
                values.Remove(StringTable.GetString(7433))
            End If
        End If
        If values.ContainsKey(StringTable.GetString(7535)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(7535)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(7535)) = New List(Of String) From {mW & StringTable.GetString(9117)}
            Else
                values.Remove(StringTable.GetString(7535))
            End If
        End If
        If values.ContainsKey(StringTable.GetString(7635)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(7635)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(7635)) = New List(Of String) From {mW}
            Else
                values.Remove(StringTable.GetString(7635))
            End If
        End If
        If values.ContainsKey(StringTable.GetString(7788)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(7788)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(7788)) = New List(Of String) From {mW}
            Else
                values.Remove(StringTable.GetString(7788))
            End If
        End If
        If values.ContainsKey(StringTable.GetString(7892)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(7892)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(7892)) = New List(Of String) From {mW}
            Else
                values.Remove(StringTable.GetString(7892))
            End If
        End If
        If values.ContainsKey(StringTable.GetString(8002)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(8002)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(8002)) = New List(Of String) From {mW}
            Else
                values.Remove(StringTable.GetString(8002))
            End If
        End If
        If values.ContainsKey(StringTable.GetString(8110)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(8110)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                values(StringTable.GetString(8110)) = New List(Of String) From {mW}
            Else
                values.Remove(StringTable.GetString(8110))
            End If
        End If
        ' v2 is set only when the joined value contains the marker; it becomes the trimmed text
        ' after the first "=", so "a=30" yields "30". The key is removed whether or not a value
        ' was taken.
        Dim v2 As Object = Nothing
        If values.ContainsKey(StringTable.GetString(8282)) Then
            Dim mW As String = JoinValues(values(StringTable.GetString(8282)), False, False)
            If Not String.IsNullOrEmpty(mW) Then
                If mW.Contains(StringTable.GetString(8824)) Then
                    v2 = mW.Split("="c)(1).Trim()
                End If
            End If
            values.Remove(StringTable.GetString(8282))
        End If
        ' v3 is reset to Nothing for an empty join, so later code can test both counts against
        ' Nothing alone.
        Dim v3 As Object = Nothing
        If values.ContainsKey(StringTable.GetString(8354)) Then
            v3 = JoinValues(values(StringTable.GetString(8354)), False, False)
            If String.IsNullOrEmpty(CStr(v3)) Then v3 = Nothing
            values.Remove(StringTable.GetString(8354))
        End If
        ' Worked example: v2 "30" and v3 "10" give a total of 40 and a percentage of 10 / 40 * 100
        ' = 25.0, rounded to one decimal. Percentage, v3 and total are formatted into one string
        ' that overwrites any existing value under the result key. A total of zero skips this
        ' step, so there is no division by zero.
        If v2 IsNot Nothing AndAlso v3 IsNot Nothing Then
            Dim total As Integer = Integer.Parse(CStr(v2)) + Integer.Parse(CStr(v3))
            If total <> 0 Then
                Dim percentage As Object = Math.Round((v3 / total) * 100, 1)
                values(StringTable.GetString(9131)) = New List(Of String) From {String.Format(StringTable.GetString(8983), percentage, v3, total)}
            End If
        End If
        Return values
    End Function

    ''' <summary>
    ''' Builds one address from three optional parts, each taken from the first list element only. A
    ''' missing or empty part keeps its default. A key that is present still counts as read even
    ''' when its value is empty, so the result may consist of defaults alone. Returns "" only when
    ''' none of the three keys exists.
    ''' </summary>
    Private Function FormatHostAddress(ByVal values As Dictionary(Of String, List(Of String))) As String
        Dim hasReadValue As Boolean = False
        Dim addressPart As String = ""
        If values.ContainsKey(StringTable.GetString(7036)) Then
            If Not String.IsNullOrEmpty(values(StringTable.GetString(7036))(0)) Then
                ' Every occurrence of the separator is stripped from the part, because the same
                ' separator is inserted once between the vertical part and this part below.
                addressPart = values(StringTable.GetString(7036))(0).Replace(StringTable.GetString(9154), "")
            End If
            hasReadValue = True
        End If
        Dim vert As String = StringTable.GetString(9157)
        If values.ContainsKey(StringTable.GetString(6402)) Then
            If Not String.IsNullOrEmpty(values(StringTable.GetString(6402))(0)) Then
                vert = values(StringTable.GetString(6402))(0)
            End If
            hasReadValue = True
        End If
        ' Normalization applies to the default value as well as to a value that was read.
        vert = TextNormalizer.Normalize(vert)
        Dim horz As String = StringTable.GetString(9160)
        If values.ContainsKey(StringTable.GetString(6940)) Then
            If Not String.IsNullOrEmpty(values(StringTable.GetString(6940))(0)) Then
                horz = values(StringTable.GetString(6940))(0)
            End If
            hasReadValue = True
        End If
        If hasReadValue Then
            ' The horizontal part is wrapped between two fixed strings and included only when it
            ' differs from one sentinel value. IIf evaluates both branches, but both are plain
            ' strings here.
            Return (vert & StringTable.GetString(9154) & addressPart & IIf(horz <> StringTable.GetString(9163), StringTable.GetString(9166) & horz & StringTable.GetString(9179), "") & StringTable.GetString(9182))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the remainder of every key that starts with the prefix, in dictionary enumeration
    ''' order. Replace removes every occurrence of the prefix, not only the leading one.
    ''' </summary>
    Private Function GetPrefixedKeys(ByVal values As Dictionary(Of String, List(Of String))) As List(Of String)
        Dim couldBeValues As New List(Of String)
        For Each entry As KeyValuePair(Of String, List(Of String)) In values
            If entry.Key.StartsWith(StringTable.GetString(8487)) Then
                couldBeValues.Add(entry.Key.Replace(StringTable.GetString(8487), ""))
            End If
        Next
        Return couldBeValues
    End Function

    ''' <summary>
    ''' Yields at most one entry, keyed by the label code that FindLabelForValue finds for the
    ''' record's data and holding the record's value. Empty input, empty data, an unmatched label or
    ''' any exception while reading all produce an empty dictionary.
    ''' </summary>
    Private Function ParseRecords(ByVal str As String) As Dictionary(Of String, List(Of String))
        If String.IsNullOrEmpty(str) Then
            Return New Dictionary(Of String, List(Of String))
        End If
        Dim output As New Dictionary(Of String, List(Of String))
        Try
            Dim record As New Config.LabelParsers.LabelRecordReader(str)
            If Not String.IsNullOrEmpty(record.data) Then
                Dim labelCode As String = FindLabelForValue(record.data)
                If Not String.IsNullOrEmpty(labelCode) Then
                    If output.ContainsKey(labelCode) Then
                        output(labelCode).Add(record.value)
                    Else
                        output.Add(labelCode, New List(Of String) From {record.value})
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return output
    End Function

    ''' <summary>
    ''' Returns at most one entry, keyed by the label's enum name. The label is picked by index from
    ''' the table stored for this info, then cast to a property code so the codec's lookup entry can
    ''' extract the value from the raw string. An empty input string, a missing lookup or an unknown
    ''' codec key gives an empty result.
    ''' </summary>
    Private Function ReadLabelValue(ByVal info As LocalTransmission.JalrovikBasedLocalInfo, ByVal codecKey As String, ByVal str As String, ByVal label As Integer) As Dictionary(Of String, List(Of String))
        Dim output As New Dictionary(Of String, List(Of String))
        If String.IsNullOrEmpty(str) Then
            Return output
        End If
        If _labelLookup IsNot Nothing AndAlso _labelLookup.ContainsEntry(codecKey) Then
            Try
                If _jalrovikScanLabelsByInfo IsNot Nothing AndAlso _jalrovikScanLabelsByInfo.ContainsKey(info) AndAlso _jalrovikScanLabelsByInfo(info) IsNot Nothing Then
                    Dim lbl As JalrovikScanLabels = _jalrovikScanLabelsByInfo(info)(label)
                    Dim labelName As String = lbl.ToString
                    Dim finalValue As String = _labelLookup(codecKey).GetValue(str, CType(lbl, DeviceRegistry.PropertyCode))
                    If Not String.IsNullOrEmpty(finalValue) Then
                        ' Only the error-state label is translated, through ResolveFlagCode
                        ' applied to the lowercased value; every other label keeps the extracted
                        ' text.
                        If labelName.Equals(JalrovikScanLabels.ERROR_ERRORSTATE.ToString) Then
                            finalValue = ResolveFlagCode(finalValue.ToLower)
                        End If
                        output.Add(labelName, New List(Of String) From {finalValue})
                    End If
                End If
            Catch ex As Exception
                ' Any failure, such as an index outside the label table, is logged with its
                ' message and stack trace and does not propagate, so the caller gets the empty
                ' dictionary.
                _logger.LogFormat(StringTable.GetString(9185), New Object() {ex.Message})
                _logger.LogText(ex.StackTrace)
            End Try
            Return output
        Else
            Return output
        End If
    End Function

#End Region

End Class
