''' <summary>
''' Several loaders each query a ValueResolver with an address, community and port, and turn the
''' answers into CacheEntry objects or into one parsed value. RecordLoader and SingleValueLoader
''' fill a case-insensitive Entries dictionary with direct answers. RecordLoader also adds two
''' derived sums once the entries they read have been stored. PercentageReport walks two resolver
''' lists in step, scales each level against a fixed full scale into a percentage stored under a
''' looked-up category key, then adds totals over fixed keys. ParsedValue fetches one answer, passes
''' it through TimestampParser, and keeps the result together with a state.
''' </summary>
Public Class RecordLoader
	''' <summary>
	''' Keys are compared with the current culture, ignoring case, so two keys that differ only by
	''' case collide and the second Entries.Add throws.
	''' </summary>
	Public Entries As Dictionary(Of String, CacheEntry)
	Public Sub New(ByVal address As String, _
	               ByVal community As String, _
	               ByVal port As Integer, _
	               ByRef resolver As ValueResolver)
		Entries = _
			New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)

		' Each lookup goes through AddEntry, which stores a Nothing answer as a Timeout entry
		' instead of skipping it, so the key exists afterwards and the indexing in the sum checks
		' below cannot miss.
		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29117),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29154), _
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29213),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29254),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29313),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29348),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29407),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29446),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29505),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29542),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29601),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29642),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		' The sum is stored only when both inputs are Normal; if either timed out, the sum key is
		' never added. For example, texts "12" and "30" become "42", while non-integer text makes
		' Integer.Parse throw.
		If Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29313)).c740d741e61b92b892cd048a5af12015c = ValueKinds.[Enum].Normal Then
			If Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29407)).c740d741e61b92b892cd048a5af12015c = ValueKinds.[Enum].Normal Then
				AddEntry _
					(StringTable.c8c581470eeb1be83d13fdcf348b6746b(188),
					 CStr(Integer.Parse(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
					                    (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29313)))) + 
					      Integer.Parse(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
					                    (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29407))))))
			End If
		End If

		' Same pattern for the second pair; it must run after both of its inputs have been added
		' by AddEntry.
		If Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29505)).c740d741e61b92b892cd048a5af12015c = ValueKinds.[Enum].Normal Then
			If Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29601)).c740d741e61b92b892cd048a5af12015c = ValueKinds.[Enum].Normal Then
				AddEntry _
					(StringTable.c8c581470eeb1be83d13fdcf348b6746b(215),
					 CStr(Integer.Parse(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
					                    (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29505)))) + 
					      Integer.Parse(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
					                    (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29601))))))
			End If
		End If

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29701),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29736),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29795),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29818),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29877),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29900),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

		AddEntry _
			(StringTable.c8c581470eeb1be83d13fdcf348b6746b(29959),
			 resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			          (address,
			           StringTable.c8c581470eeb1be83d13fdcf348b6746b(29984),
			           community, _
			           port, False, True, False, False, ValueKinds.[Enum].None))

	End Sub

	''' <summary>
	''' The state depends only on Nothing: an empty string still counts as Normal. A duplicate key
	''' makes Dictionary.Add throw, so each key may be added only once per loader.
	''' </summary>
	Private Sub AddEntry(ByVal key As String, _
	                     ByVal value As String)
		Dim entry As CacheEntry
		If value Is Nothing Then
			entry = _
				New CacheEntry(ValueKinds.[Enum].Timeout, _
				               value)
		Else
			entry = _
				New CacheEntry(ValueKinds.[Enum].Normal, _
				               value)
		End If
		Entries.Add(key, entry)
	End Sub
End Class

''' <summary>
''' Unlike RecordLoader, a Nothing answer here leaves Entries empty rather than storing a Timeout
''' entry, so callers must check ContainsKey before indexing.
''' </summary>
Public Class SingleValueLoader
	Public Entries As Dictionary(Of String, CacheEntry)
	Public Sub New(ByVal address As String, _
	               ByVal community As String, _
	               ByVal port As Integer, _
	               ByRef resolver As ValueResolver)
		Entries = _
			New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)
		Dim result As String

		result = _
			resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			         (address, StringTable.c8c581470eeb1be83d13fdcf348b6746b(30045), _
			          community, _
			          port, False, True, False, False, ValueKinds.[Enum].None)
		If result IsNot Nothing Then
			Entries.Add(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30096), _
			            New CacheEntry(ValueKinds.[Enum].Normal, _
			                           result))
		End If
	End Sub
End Class

Public Class PercentageReport
	Public Entries As Dictionary(Of String, CacheEntry)
	Private fullScale As Integer
	Public Sub New(ByVal address As String, _
	               ByVal community As String, _
	               ByVal port As Integer, _
	               ByVal strictMatch As Boolean, _
	               ByRef resolver As ValueResolver)
		Entries = _
			New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)
		' Divisor for every level: a raw level of 62150400 gives 62150400 / 124300800 * 100 = 50.
		fullScale = 124300800

		' Only the values of the returned pairs are kept; their keys are dropped, and the values
		' are paired with levels purely by position.
		Dim indexes As New List(Of String)
		For Each pair As KeyValuePair(Of String, String) In _
			resolver.c99dd15c4e41de499faa0142170b1b4a4 _
			         (address, StringTable.c8c581470eeb1be83d13fdcf348b6746b(30181), _
			          community, _
			          port, True, False)
			indexes.Add(pair.Value)
		Next

		Dim levels As New List(Of String)
		For Each pair As KeyValuePair(Of String, String) In _
			resolver.c99dd15c4e41de499faa0142170b1b4a4 _
			         (address, StringTable.c8c581470eeb1be83d13fdcf348b6746b(30236), _
			          community, _
			          port, True, False)
			levels.Add(pair.Value)
		Next

		' The loop follows the levels list, so extra indexes are ignored. A level with no index at
		' its position gets Nothing, for which GetCategoryKey returns Nothing, and the level is
		' skipped.
		For index = 0 To levels.Count - 1
			Dim level As String = levels(index)

			If Not String.IsNullOrEmpty(level) Then
				level = (CDbl(Integer.Parse(level)) / _
				         CDbl(fullScale)) * 100
			End If

			Dim indexValue As Object = Nothing
			If indexes.Count - 1 >= index Then
				indexValue = indexes(index)
			End If

			Dim dctColorKey As String = _
				GetCategoryKey(CStr(indexValue), address, _
				               community, _
				               port, strictMatch, _
				               resolver)
			' Levels whose category key cannot be resolved are dropped entirely. Two levels
			' mapping to the same category key make Entries.Add throw.
			If dctColorKey Is Nothing Then Continue For

			' Only a level of Nothing or an empty level is stored as NotSupported. A level that
			' was actually read is stored with its rounded percentage.
			If String.IsNullOrEmpty(level) Then
				Entries.Add(dctColorKey, _
				            CacheEntry.cdfaa81ddf495cf2107d542da566add2a _
				              (ValueKinds.[Enum].NotSupported, Nothing))
			Else
				If dctColorKey Is Nothing Then
					Entries.Add(Nothing, _
					            CacheEntry.cdfaa81ddf495cf2107d542da566add2a _
					              (ValueKinds.[Enum].NotSupported, Math.Round(Decimal.Parse(level), 1)))
				Else
					' Decimal Math.Round defaults to round-half-to-even, so 33.333 becomes 33.3
					' and 12.25 becomes 12.2.
					Entries.Add(dctColorKey, _
					            CacheEntry.cdfaa81ddf495cf2107d542da566add2a _
					              (ValueKinds.[Enum].Normal, Math.Round(Decimal.Parse(level), 1)))
				End If
			End If
		Next index

		' Both totals start at zero. allPresent turns False as soon as any input key is missing or
		' the text returned for it by c3b3cdb8fd016ac65070da04a84a1047e is empty.
		Dim partialTotal, grandTotal As New Decimal
		Dim allPresent As Boolean = True

		' The three fixed keys below are added into partialTotal one at a time. A NotSupported
		' entry counts as absent only when its returned text is empty.
		If Entries.ContainsKey(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30291)) AndAlso _
		   Not String.IsNullOrEmpty(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
		                                      (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30291)))) Then
			partialTotal = _
				partialTotal + _
				Decimal.Parse(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
				                        (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30291))))
		Else
			allPresent = False
		End If

		If Entries.ContainsKey(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30318)) AndAlso _
		   Not String.IsNullOrEmpty(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
		                                      (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30318)))) Then
			partialTotal = _
				partialTotal + _
				Decimal.Parse(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
				                        (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30318))))
		Else
			allPresent = False
		End If

		If Entries.ContainsKey(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30351)) AndAlso _
		   Not String.IsNullOrEmpty(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
		                                      (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30351)))) Then
			partialTotal = _
				partialTotal + _
				Decimal.Parse(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
				                        (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30351))))
		Else
			allPresent = False
		End If

		' The partial total is stored only when all three inputs were found; for example, 20.5 +
		' 30.0 + 10.2 stores 60.7.
		If allPresent Then
			Entries.Add(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30382), _
			            CacheEntry.cdfaa81ddf495cf2107d542da566add2a _
			              (ValueKinds.[Enum].Normal, Math.Round(partialTotal, _
			                                                    1)))
		End If
		' The fourth value is added only on top of a complete partial total. When it is missing,
		' allPresent is cleared so that no grand total is stored; for example, 60.7 + 15.3 gives
		' 76.0.
		If Entries.ContainsKey(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30421)) AndAlso _
		   Not String.IsNullOrEmpty(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
		                                      (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30421)))) Then
			If allPresent Then
				grandTotal = _
					partialTotal + _
					Decimal.Parse(CacheEntry.c3b3cdb8fd016ac65070da04a84a1047e _
					                        (Entries(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30421))))
			End If
		Else
			allPresent = False
		End If

		If allPresent Then
			Entries.Add(StringTable.c8c581470eeb1be83d13fdcf348b6746b(30450), _
			            CacheEntry.cdfaa81ddf495cf2107d542da566add2a _
			              (ValueKinds.[Enum].Normal, Math.Round(grandTotal, _
			                                                    1)))
		End If
	End Sub

	''' <summary>
	''' Returns Nothing when the index is empty or the resolver answer is empty. Otherwise it looks
	''' up a fixed prefix joined to the index, maps the answer through ClassifierUtils.FindCategory
	''' using strictMatch, and appends a fixed suffix to form the Entries key.
	''' </summary>
	Private Function GetCategoryKey(ByVal supplyIndex As String, _
	                                ByVal address As String, _
	                                ByVal community As String, _
	                                ByVal port As Integer, _
	                                ByVal strictMatch As Boolean, _
	                                ByRef resolver As ValueResolver) As _
		String
		Dim result As String = Nothing

		If Not String.IsNullOrEmpty(supplyIndex) Then
			result = _
				resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
				         (address, _
				          StringTable.c8c581470eeb1be83d13fdcf348b6746b(30109) & supplyIndex, _
				          community, _
				          port, False, False, False, False, ValueKinds.[Enum].None)
			If Not String.IsNullOrEmpty(result) Then
				result = _
					ClassifierUtils _
					  .FindCategory(result, _
					                strictMatch) & StringTable.c8c581470eeb1be83d13fdcf348b6746b(30162)
			Else
				result = Nothing
			End If
		End If

		Return result
	End Function

End Class

''' <summary>
''' Holds a single value read and parsed once in the constructor; the public setters let callers
''' overwrite both fields afterwards.
''' </summary>
Public Class ParsedValue

	Private _value As String
	Private _valueState As ValueKinds.[Enum]

	Public Sub New(ByVal address As String, _
	               ByVal community As String, _
	               ByVal port As Integer, _
	               ByRef resolver As ValueResolver)
		Dim result As String
		result = _
			resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
			         (address, StringTable.c8c581470eeb1be83d13fdcf348b6746b(30479), _
			          community, _
			          port, True, True, False, False, ValueKinds.[Enum].None)
		' Only answers of exactly 14 characters get the fixed suffix appended before parsing;
		' answers of any other length reach TimestampParser unchanged.
		If result IsNot Nothing AndAlso result.Length = 14 Then result += StringTable.c8c581470eeb1be83d13fdcf348b6746b(453)
		If result IsNot Nothing Then
			Dim entry As ParsedEntry = _
				TimestampParser.ParseTimestamp(result)
			' An answer that TimestampParser cannot parse is still marked Normal but with an empty
			' Value, which keeps it distinct from no answer at all.
			If entry IsNot Nothing Then
				Value = entry.c375c633cbc0dc95efdb7c2d8e8157413
				ValueState = ValueKinds.[Enum].Normal
			Else
				Value = ""
				ValueState = ValueKinds.[Enum].Normal
			End If
			' Leaving here stops the Timeout assignments below from overwriting the values just
			' set.
			Exit Sub
		End If
		' Reached only when the resolver returned Nothing.
		Value = Nothing
		ValueState = ValueKinds.[Enum].Timeout
	End Sub

	Public Property Value() As String
		Get
			Return _value
		End Get
		Set(ByVal value As String)
			_value = value
		End Set
	End Property

	Public Property ValueState() As ValueKinds.[Enum]
		Get
			Return _valueState
		End Get
		Set(ByVal value As ValueKinds.[Enum])
			_valueState = value
		End Set
	End Property

End Class
