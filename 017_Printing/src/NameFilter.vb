''' <summary>
''' Holds two fixed lists of strings read from StringTable and checks input against them. The shared
''' constructor fills both lists once, before any shared member runs, so the match methods only read
''' them. Every check trims and upper-cases the input first, so a stored entry can match only if it
''' is itself upper-case with no outer spaces.
''' </summary>
Public Class NameFilter
	Private Shared m_basicOIDs As List(Of String)
	Private Shared m_extendedOIDs As List(Of String)

	Shared Sub New()
		m_basicOIDs = New List(Of String)
		m_extendedOIDs = New List(Of String)

		m_basicOIDs.Add(StringTable.GetString(15686))
		m_basicOIDs.Add(StringTable.GetString(15739))
		m_basicOIDs.Add(StringTable.GetString(15798))
		m_basicOIDs.Add(StringTable.GetString(15849))
		m_basicOIDs.Add(StringTable.GetString(15912))
		m_basicOIDs.Add(StringTable.GetString(15971))
		m_basicOIDs.Add(StringTable.GetString(16030))
		m_basicOIDs.Add(StringTable.GetString(16083))
		m_basicOIDs.Add(StringTable.GetString(16142))
		m_basicOIDs.Add(StringTable.GetString(16201))
		m_basicOIDs.Add(StringTable.GetString(16254))
		m_basicOIDs.Add(StringTable.GetString(16313))
		m_basicOIDs.Add(StringTable.GetString(16366))
		m_basicOIDs.Add(StringTable.GetString(16429))
		m_basicOIDs.Add(StringTable.GetString(16480))
		m_basicOIDs.Add(StringTable.GetString(16539))
		m_basicOIDs.Add(StringTable.GetString(16598))

		m_extendedOIDs.Add(StringTable.GetString(16649))
		m_extendedOIDs.Add(StringTable.GetString(16714))
		m_extendedOIDs.Add(StringTable.GetString(16779))
		m_extendedOIDs.Add(StringTable.GetString(16838))
	End Sub

	Public Shared Function IsPrimaryMatch(ByVal OID As String) As Boolean
		' Null or empty input returns False before Trim runs, but a string of only spaces passes
		' this check and is compared after trimming.
		If String.IsNullOrEmpty(OID) Then Return False
		Return m_basicOIDs.Contains(OID.Trim.ToUpper)
	End Function

	Public Shared Function IsSecondaryMatch(ByVal OID As String) As Boolean
		If String.IsNullOrEmpty(OID) Then Return False
		Return m_extendedOIDs.Contains(OID.Trim.ToUpper)
	End Function

	Public Shared Function ContainsMarker(ByVal OID As String) As Boolean
		' Only Nothing is rejected here, so an empty string still reaches the substring test
		' below.
		If OID Is Nothing Then Return False

		OID = OID.Trim.ToUpper
		' The input is upper-cased but the marker from StringTable is not, so the match is a plain
		' substring test against that exact text.
		If OID.Contains(StringTable.GetString(15663)) Then Return True

		Return False

	End Function

End Class
