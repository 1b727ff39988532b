''' <summary>
''' Extends RecordParser to find the row belonging to one device and store up to two derived strings
''' in Cache. The constructor reads the device index from the resolver first. GetCombinedValue and
''' GetIndexedValue then each call FindIndex to find the entry whose value equals that index, and
''' use its last dotted segment to build further reads. Either result is cached only when it is
''' non-empty, and both helpers return an empty string on any exception.
''' </summary>
Public Class ReportLoader
	Inherits RecordParser

	Private m_Community As String
	Private m_IPAddress As String
	Private m_Port As Integer
	Private m_Resolver As ValueResolver
	Private m_DeviceIndex As Integer

	Public Sub New(ByVal IPAddress As String, ByVal Community As String, ByVal Port As Integer, ByRef Resolver As ValueResolver)
		MyBase.New(Resolver)
		m_Community = Community
		m_IPAddress = IPAddress
		m_Port = Port
		m_Resolver = Resolver

		' This must run before the lookups below, because FindIndex compares against
		' m_DeviceIndex; CInt throws here if the value cannot be converted, and that ends
		' construction.
		m_DeviceIndex = CInt(Resolver.GetValue(IPAddress, StringTable.GetString(17205), Community, Port, False, False, False, False, Nothing))

		Dim strCombined As String = GetCombinedValue()
		If Not String.IsNullOrEmpty(strCombined) Then
			Cache.Add(StringTable.GetString(17260), strCombined)
		End If

		' GetIndexedValue returns Object, so CStr converts it before the emptiness test.
		Dim strIndexed As String = CStr(GetIndexedValue())
		If Not String.IsNullOrEmpty(strIndexed) Then
			Cache.Add(StringTable.GetString(17279), strIndexed)
		End If
	End Sub

	''' <summary>
	''' Splits each reply on tabs and parses the last field; on a match the last dot-separated
	''' segment of strOID goes out through Index, so an OID ending in ".7" gives "7". Returns -1 if
	''' no match is found.
	''' </summary>
	Private Function FindIndex(ByVal BaseOID As String, ByRef Index As String) As Integer
		Dim strOID As String = BaseOID
		While strOID.Contains(BaseOID)
			Dim nValue As Integer
			Dim values As List(Of String) = New List(Of String)(Reader.GetValue(m_IPAddress, strOID, m_Community, m_Port, False, False, True, False, Nothing).Split(ControlChars.Tab))
			' A non-numeric last field is skipped by TryParse rather than raising.
			If Integer.TryParse(values(values.Count - 1), nValue) Then
				If nValue = m_DeviceIndex Then
					Dim parts As List(Of String) = New List(Of String)(strOID.Split("."c))
					Index = parts(parts.Count - 1)
					Return nValue
				End If
			End If
		End While
		Return -1
	End Function

	Private Function GetCombinedValue() As String
		Try
			Dim strIndex As String = ""
			Dim nIndex As Integer = FindIndex(StringTable.GetString(16891), strIndex)
			Dim strSecond As String = ""
			' Only a positive index counts as found, so both -1 and a device index of 0 fall
			' through to the empty result.
			If nIndex > 0 Then
				Dim strFirst As String = Reader.GetValue(m_IPAddress, StringTable.GetString(16952) & strIndex, m_Community, m_Port, False, False, False, False, Nothing)
				strSecond = Reader.GetValue(m_IPAddress, StringTable.GetString(17015) & strIndex, m_Community, m_Port, False, False, False, False, Nothing)
				' Values "A" and "B" come back as "A", then the StringTable separator, then "B".
				Return strFirst & StringTable.GetString(17078) & strSecond
			End If
		Catch
		End Try
		' Any exception from FindIndex or the reads is swallowed and ends here as an empty string.
		Return ""
	End Function

	Private Function GetIndexedValue() As Object
		Try
			Dim strIndex As String = ""
			Dim nIndex As Integer = FindIndex(StringTable.GetString(17081), strIndex)
			Dim strValue As String = ""
			If nIndex > 0 Then
				strValue = Reader.GetValue(m_IPAddress, StringTable.GetString(17142) & strIndex, m_Community, m_Port, False, False, False, False, Nothing)
			End If
			' Still empty when no positive index was found.
			Return strValue
		Catch
		End Try
		Return ""
	End Function

End Class
