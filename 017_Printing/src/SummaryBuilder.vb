''' <summary>
''' Reads six values from the resolver into Results under keys taken from StringTable, then adds up
''' to three sums, each built from a fixed pair of those values. A sum is added only when both of
''' its inputs are not Nothing. Its inputs go through ParseInt, so non-numeric text counts as zero.
''' Callers read everything through the public Results dictionary after construction.
''' </summary>
Public Class SummaryBuilder
#Region "Member Variables"

	Public Results As Dictionary(Of String, String)
#End Region

#Region "Constructors"

	Public Sub New(ByVal IPAddress As String, ByVal Community As String, ByVal Port As Integer, ByRef Resolver As ValueResolver)
		Results = New Dictionary(Of String, String)

		' All six keys are added before any sum is computed, so the indexer reads below find their
		' keys; Add throws if two keys from StringTable are equal.
		Results.Add(StringTable.GetString(17316), Resolver.GetValue(IPAddress, StringTable.GetString(17379), Community, Port, False, True, False, False, Nothing))
		Results.Add(StringTable.GetString(17446), Resolver.GetValue(IPAddress, StringTable.GetString(17509), Community, Port, False, True, False, False, Nothing))
		Results.Add(StringTable.GetString(17576), Resolver.GetValue(IPAddress, StringTable.GetString(17639), Community, Port, False, True, False, False, Nothing))
		Results.Add(StringTable.GetString(17706), Resolver.GetValue(IPAddress, StringTable.GetString(17771), Community, Port, False, True, False, False, Nothing))
		Results.Add(StringTable.GetString(17838), Resolver.GetValue(IPAddress, StringTable.GetString(17903), Community, Port, False, True, False, False, Nothing))
		Results.Add(StringTable.GetString(17970), Resolver.GetValue(IPAddress, StringTable.GetString(18035), Community, Port, False, True, False, False, Nothing))

		If Results(StringTable.GetString(17316)) IsNot Nothing Then
			If Results(StringTable.GetString(17706)) IsNot Nothing Then
				' With "3" and "4" this stores "7", and with "3" and "x" it stores "3"; Integer
				' addition throws OverflowException if the sum passes Integer.MaxValue.
				Dim nFirstTotal As Integer = ParseInt(Results(StringTable.GetString(17316))) + ParseInt(Results(StringTable.GetString(17706)))
				Results.Add(StringTable.GetString(18102), CStr(nFirstTotal))
			End If
		End If

		If Results(StringTable.GetString(17446)) IsNot Nothing Then
			If Results(StringTable.GetString(17838)) IsNot Nothing Then
				' Pairs the second value read with the fifth.
				Dim nSecondTotal As Integer = ParseInt(Results(StringTable.GetString(17446))) + ParseInt(Results(StringTable.GetString(17838)))
				Results.Add(StringTable.GetString(18183), CStr(nSecondTotal))
			End If
		End If

		If Results(StringTable.GetString(17576)) IsNot Nothing Then
			If Results(StringTable.GetString(17970)) IsNot Nothing Then
				' Pairs the third value read with the sixth.
				Dim nThirdTotal As Integer = ParseInt(Results(StringTable.GetString(17576))) + ParseInt(Results(StringTable.GetString(17970)))
				Results.Add(StringTable.GetString(18264), CStr(nThirdTotal))
			End If
		End If
	End Sub
#End Region

#Region "Private Methods"

	''' <summary>
	''' TryParse sets nResult to zero on failure, including for Nothing, so unparsable text maps to
	''' 0 instead of throwing.
	''' </summary>
	Private Function ParseInt(ByVal Value As String) As Integer
		Dim nResult As Integer = 0
		Integer.TryParse(Value, nResult)
		Return nResult
	End Function

#End Region
End Class
