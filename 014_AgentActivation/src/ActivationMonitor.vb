''' <summary>
''' Singleton used to cache the activation status of the service.
''' </summary>
Public Class ActivationMonitor
    ''' <summary>
    ''' GetInstance creates this lazily under _instanceLock, so concurrent first callers share one
    ''' monitor and one timer.
    ''' </summary>
    Private Shared _instance As ActivationMonitor
    Private _timer As System.Threading.Timer
    ''' <summary>
    ''' Both delays go to ComputeNextCheck. The wait starts at 45 minutes and doubles while below
    ''' the one-day cap, then advances in whole multiples of the cap.
    ''' </summary>
    Private Const InitialRetryDelay As Integer = 45 'Minutes
    Private Const MaxRetryDelay As Integer = 1440 'Minutes (1 day)
    Private Shared ReadOnly _instanceLock As New Object

    Private _Log As EventLogger
    Private Property Log() As EventLogger
        Get
            Return _Log
        End Get
        Set(ByVal value As EventLogger)
            _Log = value
        End Set
    End Property

    ''' <summary>
    ''' True while the in-memory activation mark is set; TimerCheck keeps that mark in step with the
    ''' cache file.
    ''' </summary>
    Public ReadOnly Property IsActivated() As Boolean
        Get
            Return ActivationCache.ActivatedAt.HasValue
        End Get
    End Property

    ''' <summary>
    ''' Clears the activation status cache
    ''' </summary>
    Public Sub ClearActivation()
        ' Clears both in-memory timestamps and deletes the cache file, so the next timer tick
        ' leaves the state inactive.
        ActivationCache.Reset()
    End Sub

    ''' <summary>
    ''' Caches the activation status as active
    ''' </summary>
    Public Sub EnsureActivated()
        If Not (IsActivated()) Then
            ' Skipping an existing mark keeps its original in-memory time.
            ActivationCache.MarkActivated()
        End If
    End Sub

    ''' <summary>
    ''' Get the recommended retry delay for a failed activation attempt.
    ''' </summary>
    Public Function GetRemainingMilliseconds() As Integer
        If IsActivated() Then
            Dim nextContact As DateTime? = ActivationCache.ExpiresAt
            If (nextContact.HasValue) Then
                Log.Message("Next contact is set to '{0}'.", nextContact.Value.ToLocalTime())
            End If

            ' The wait is measured from the in-memory activation mark, round-tripped through its
            ' string form. ComputeNextCheck returns a time after utcNow by at most MaxRetryDelay
            ' minutes, so the result stays within 86,400,000 ms and fits in an Integer.
            Dim failedContactTime As DateTime = DateTime.Parse(CType(ActivationCache.ActivatedAt.Value, String))
            Dim utcNow As DateTime = DateTime.UtcNow
            Dim nextActivationAttempt As DateTime = ComputeNextCheck(failedContactTime, utcNow, InitialRetryDelay, MaxRetryDelay)
            Log.Message("Next activation attempt scheduled for '{0}'.", nextActivationAttempt.ToLocalTime())

            Return CInt(DateDiff(DateInterval.Second, utcNow, nextActivationAttempt) * 1000)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Gets the amount of time that has to pass before the next link attempt.
    ''' </summary>
    Public Function GetRemainingTime() As TimeSpan
        If Not (IsActivated()) Then
            ' Returning Nothing from a TimeSpan function yields TimeSpan.Zero.
            Return Nothing
        End If

        ' The result is negative whenever the persisted timestamp lies in the past.
        Dim nextContact As DateTime = DateTime.Parse(CType(ActivationCache.ExpiresAt.Value, String))
        Return nextContact.Subtract(DateTime.UtcNow)
    End Function

    Public Shared Function GetInstance() As ActivationMonitor
        SyncLock _instanceLock
            If (_instance Is Nothing) Then
                _instance = New ActivationMonitor()
            End If
            Return _instance
        End SyncLock
    End Function

    Private Sub New()
        Me.Log = New EventLogger("110", "24")

        'Restore the activation state persisted by a previous run of the app.
        If (ActivationCache.ExpiresAt.HasValue) Then
            ' Reading ExpiresAt above has already cached the file's timestamp, so the
            ' MarkActivated call this leads to does not rewrite the file.
            Me.EnsureActivated()
        End If

        'Timer to keep the activation state in sync with the cache file.
        _timer = New System.Threading.Timer(AddressOf TimerCheck, Nothing, 0, 2000)
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread right after construction and every 2 seconds, with the cache
    ''' file as the source of truth. A deleted file drops the activation, and an existing file marks
    ''' it. A file whose content fails to parse is overwritten with the current time on that path,
    ''' because MarkActivated finds no cached timestamp.
    ''' </summary>
    Private Sub TimerCheck(ByVal state As Object)
        Dim fileExists As Object = ActivationCache.CacheFileExists()
        Dim activated As Boolean = IsActivated
        If activated AndAlso Not fileExists Then
            ClearActivation()
            Return
        End If
        If Not activated AndAlso fileExists Then
            EnsureActivated()
        End If
    End Sub

    ''' <summary>
    ''' Schedules the next retry after lastErrorTime by doubling delays up to maxRetryDelayMinutes
    ''' and skipping slots already past. With 45 and 1440, an error at 00:00 and now 03:00, the
    ''' slots are 00:45, then +90 to 02:15, then +180 to 05:15, which is returned.
    ''' </summary>
    Friend Shared Function ComputeNextCheck(ByVal lastErrorTime As DateTime, ByVal utcNow As DateTime, ByVal initialRetryDelayMinutes As Integer, ByVal maxRetryDelayMinutes As Integer) As DateTime
        If (lastErrorTime > utcNow) Then
            Throw New ArgumentException("Last error time cannot be greater than the current time.", CType(lastErrorTime, String))
        End If
        If (initialRetryDelayMinutes <= 0 OrElse initialRetryDelayMinutes > maxRetryDelayMinutes) Then
            Throw New ArgumentException("Invalid initial retry delay.", CType(initialRetryDelayMinutes, String))
        End If

        Dim delayMinutes As Integer = initialRetryDelayMinutes
        Dim nextRetryTime As DateTime = lastErrorTime.AddMinutes(delayMinutes)

        'Some abstract math to slightly dillute the thundering herd problem
        While (DateDiff(DateInterval.Second, utcNow, nextRetryTime) <= 0)
            If (delayMinutes * 2 < maxRetryDelayMinutes) Then
                delayMinutes *= 2
            Else
                ' Once doubling would reach the cap, this jumps by the smallest whole multiple of
                ' the cap that passes utcNow. For example, 3000 minutes behind with a 1440 cap
                ' gives ceil(3000/1440)=3, a 4320-minute step landing 1320 minutes ahead.
                delayMinutes = CInt(System.Math.Ceiling(DateDiff(DateInterval.Second, nextRetryTime, utcNow) / 60.0 / (maxRetryDelayMinutes)) * maxRetryDelayMinutes)
            End If
            ' This happens when nextRetryTime equals utcNow to the second, so the loop still
            ' advances by a full cap.
            If (delayMinutes = 0) Then
                delayMinutes = maxRetryDelayMinutes
            End If
            nextRetryTime = nextRetryTime.AddMinutes(delayMinutes)
        End While

        Return nextRetryTime
    End Function

    ''' <summary>
    ''' A cache used to store activation details.
    ''' </summary>
    Private MustInherit Class ActivationCache
        ''' <summary>
        ''' _NextContact backs ActivatedAt and lives only in memory, while _LastContact backs
        ''' ExpiresAt and mirrors the timestamp stored in the cache file.
        ''' </summary>
        Private Shared _NextContact As DateTime? = Nothing
        Private Shared _LastContact As DateTime? = Nothing

        ''' <summary>
        ''' Every Friend member takes this lock, and the private file helpers are only called while
        ''' it is held.
        ''' </summary>
        Private Shared ReadOnly _LockObject As New Object
        Private Shared ReadOnly TimeStampFilePath As String = AppPaths.GetDataDirectory() + "\dca.dat"

        Friend Shared ReadOnly Property ActivatedAt() As DateTime?
            Get
                SyncLock _LockObject
                    Return _NextContact
                End SyncLock
            End Get
        End Property

        Friend Shared ReadOnly Property ExpiresAt() As DateTime?
            Get
                SyncLock _LockObject
                    ' Loads from the file only while nothing is cached; a missing or unparsable
                    ' file leaves it empty, so each later read tries the file again.
                    If Not (_LastContact.HasValue) Then
                        _LastContact = GetPersistentActivationToken()
                    End If
                    Return _LastContact
                End SyncLock
            End Get
        End Property

        Friend Shared Sub Reset()
            SyncLock _LockObject
                _NextContact = Nothing
                _LastContact = Nothing
                RemovePersistentToken()
            End SyncLock
        End Sub

        Friend Shared Function CacheFileExists() As Object
            SyncLock _LockObject
                Return IO.File.Exists(TimeStampFilePath)
            End SyncLock
        End Function

        Friend Shared Sub MarkActivated()
            SyncLock _LockObject
                ' Each call refreshes the in-memory mark to now, but the file is written only when
                ' no persisted timestamp is cached.
                _NextContact = DateTime.UtcNow
                If Not (_LastContact.HasValue) Then
                    _LastContact = _NextContact
                    SavePersistentActivationToken(_LastContact.Value)
                End If
            End SyncLock
        End Sub

        Private Shared Sub RemovePersistentToken()
            If (IO.File.Exists(TimeStampFilePath)) Then
                IO.File.Delete(TimeStampFilePath)
            End If
        End Sub

        Private Shared Function GetPersistentActivationToken() As DateTime?
            If Not (IO.File.Exists(TimeStampFilePath)) Then
                Return Nothing
            End If

            Dim sr As New IO.StreamReader(New IO.FileStream(TimeStampFilePath, IO.FileMode.Open))
            Dim fileContent As String = sr.ReadToEnd()
            sr.Close()
            Dim stamp As DateTime

            ' Content that TryParse rejects yields Nothing, the same as a missing file.
            If (DateTime.TryParse(fileContent.Trim, stamp)) Then
                Return stamp
            Else
                Return Nothing
            End If
        End Function

        Private Shared Sub SavePersistentActivationToken(ByVal time As DateTime)
            Dim sw As New IO.StreamWriter(New IO.FileStream(TimeStampFilePath, IO.FileMode.Create))
            sw.Write(time.ToString("yyyy-MM-dd hh:mm:ss UTC").TrimEnd("Z"c))
            sw.Close()
        End Sub
    End Class

End Class
