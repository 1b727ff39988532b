Imports System
Imports DalmeBex.DCA
Imports DalmeBex.DCA.IPFRemote
Imports DalmeBex.DCA.Transmission
Imports DalmeBex.Common

Public Class DeltaTransmitter

#Region "Constructors"

	Public Sub New(ByVal serverUrl As String, ByRef settings As DCASettings, ByRef profileName As String)
		Dim machineName As String = New MachineInfo().Name
		Dim userName As String = New UserInfo().Name
		' The profile indexer throws if profileName is not a key, and only that profile's
		' MaskHostPrivateInfo setting reaches the delta file.
		m_Outgoing = New DeltaFile(machineName, userName, serverUrl, settings.Profiles(profileName).MaskHostPrivateInfo)
	End Sub

#End Region

#Region "Delegates"

	Delegate Sub StateHandler(ByVal state As SyncState)
	Delegate Sub StatusHandler(ByVal state As SyncState)

#End Region

#Region "Events"

	Event StateChanged As StateHandler
	Event StatusChanged As StatusHandler

#End Region

#Region "Properties"

	Dim m_LastAttempt As Date = Date.MinValue ' Tracks the last time the task was ran
	''' <summary>
	''' Date.MinValue means no success has been recorded, and IsRecentlySent treats it as not
	''' recently sent.
	''' </summary>
	Dim m_LastSuccess As Date = Date.MinValue

	Public Property LastSuccess() As Date
		Get
			Return m_LastSuccess
		End Get
		Set(ByVal value As Date)
			m_LastSuccess = value
		End Set
	End Property
	Public Property LastAttempt() As Date
		Get
			Return m_LastAttempt
		End Get
		Set(ByVal value As Date)
			m_LastAttempt = value
		End Set
	End Property

	Dim m_RemoteState As New StateClass()
	Dim m_Outgoing As DeltaFile

	Public Property RemoteState() As StateClass
		Get
			Return m_RemoteState
		End Get
		Set(ByVal value As StateClass)
			m_RemoteState = value
		End Set
	End Property
	Public Property Outgoing() As DeltaFile
		Get
			Return m_Outgoing
		End Get
		Set(ByVal value As DeltaFile)
			m_Outgoing = value
		End Set
	End Property
	Dim m_IsPaused As Boolean = False
	Public Property IsPaused() As Boolean
		Get
			Return m_IsPaused
		End Get
		Set(ByVal value As Boolean)
			m_IsPaused = value
		End Set
	End Property

#End Region

#Region "Methods"

	''' <summary>
	''' Returns True only when the last success is younger than the interval; a non-positive
	''' interval, an unknown unit or any exception yields False.
	''' </summary>
	Public Function IsRecentlySent(ByVal interval As Integer, ByVal intervalUnit As String) As Boolean

		' Determine if the task should be ran now or if it should wait longer before running it
		Try

			' If the returned value is 0 or less, then exit the function since the interval should only be greater than 0 to be valid
			If Not IsNothing(interval) Then
				If interval <= 0 Then
					Return False
				End If
			Else
				Return False
			End If

			If IsNothing(m_LastSuccess) Then
				Return False
			Else

				' Matching ignores case and surrounding spaces, so " h" counts as hours.
				Select Case intervalUnit.ToUpper.Trim
					Case "D" ' days
						' Converted to seconds, so 2 with "H" becomes 7200; with integer overflow
						' checks on, a product past Integer range throws and the Catch returns
						' False.
						interval *= 86400
					Case "H" ' hours
						interval *= 3600
					Case "M" ' minutes
						interval *= 60
					Case Else
						' Not a valid value for the interval string
						Return False
				End Select

				' Determine if the interval has expired
				If Date.Compare(Date.MinValue, m_LastSuccess) = 0 _
				OrElse DateDiff(DateInterval.Second, m_LastSuccess, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) >= interval Then
					Return False
				End If

				Return True

			End If

		Catch
			Return False
		End Try

	End Function

#End Region

End Class
