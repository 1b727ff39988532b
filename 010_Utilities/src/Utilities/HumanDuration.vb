Namespace Utilities
''' <summary>
''' Splits a signed millisecond span into whole days, hours, minutes and seconds for Text and Parts.
''' Milliseconds left after the seconds step are dropped.
''' </summary>
Public Class HumanDuration

#Region " Public Implementations "
  ''' <summary>
  ''' Constructor that creates a HumanDuration object from two DateTime objects.
  ''' </summary>
  ''' <param name="endTime"></param>
  ''' <param name="startTime"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal endTime As Date, ByVal startTime As Date)
    Try
      ' The / operator divides as floating point and CLng rounds to nearest, so 25,000 ticks (2.5
      ' ms) becomes 2. The result is negative when endTime is earlier. If the catch runs, msSpan
      ' stays 0.
      Me.msSpan = CLng((endTime.Ticks - startTime.Ticks) / TimeSpan.TicksPerMillisecond)
    Catch
    End Try
    Me.OnConstruct()
  End Sub

  ''' <summary>
  ''' Constructor that creates a HumanDuration using a TimeSpan object.
  ''' </summary>
  ''' <param name="ts"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal ts As TimeSpan)
    Me.msSpan = CLng(ts.TotalMilliseconds)
    Me.OnConstruct()
  End Sub

  ''' <summary>
  ''' Constructor that creates a HumanDuration using the total number of milliseconds between 
  ''' the two time points.
  ''' </summary>
  ''' <param name="spanMS"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal spanMS As Long)
    Me.msSpan = spanMS
    Me.OnConstruct()
  End Sub

  ''' <summary>
  ''' Constructor that creates a HumanDuration given a number of seconds and milliseconds.
  ''' </summary>
  ''' <param name="ss">Number of seconds.</param>
  ''' <param name="ms">Number of milliseconds.</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal ss As Integer, ByVal ms As Long)
    Me.New(ms + CLng(ss) * 1000)
  End Sub

  ''' <summary>
  ''' Constructor that creates a HumanDuration given a number of minutes, seconds and milliseconds.
  ''' </summary>
  ''' <param name="mm">Number of minutes.</param>
  ''' <param name="ss">Number of seconds.</param>
  ''' <param name="ms">Number of milliseconds.</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal mm As Integer, ByVal ss As Integer, ByVal ms As Long)
    Me.New(ss + mm * 60, ms)
  End Sub

  ''' <summary>
  ''' Constructor that creates a HumanDuration given a number of hours, minutes, seconds and milliseconds.
  ''' </summary>
  ''' <param name="hh">Number of hours.</param>
  ''' <param name="mm">Number of minutes.</param>
  ''' <param name="ss">Number of seconds.</param>
  ''' <param name="ms">Number of milliseconds.</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal hh As Integer, ByVal mm As Integer, ByVal ss As Integer, ByVal ms As Long)
    Me.New(mm + hh * 60, ss, ms)
  End Sub

  ''' <summary>
  ''' Constructor that creates a HumanDuration given a number of days, hours, minutes, seconds and milliseconds.
  ''' </summary>
  ''' <param name="dd">Number of days.</param>
  ''' <param name="hh">Number of hours.</param>
  ''' <param name="mm">Number of minutes.</param>
  ''' <param name="ss">Number of seconds.</param>
  ''' <param name="ms">Number of milliseconds.</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal dd As Integer, ByVal hh As Integer, ByVal mm As Integer, ByVal ss As Integer, ByVal ms As Long)
    ' Each wider constructor folds its largest unit into the next and chains down. For example,
    ' (1, 2, 0, 0, 0) becomes 26 hours, then 1,560 minutes, then 93,600,000 ms.
    Me.New(hh + dd * 24, mm, ss, ms)
  End Sub
#End Region

#Region " Private Members "
  Private ouputStr As String
  Private msSpan As Long
#End Region

#Region " Private Implementations "
  Private Sub OnConstruct()
    ' An exception leaves Text and Parts holding whatever was added before it.
    Try
      Me.ouputStr = ""
      Me.r_struct = New Dictionary(Of String, String)()

      ' Get days difference value.
      Dim days As Double = TimeSpan.FromMilliseconds(Me.msSpan).TotalDays()
      Me.checkByType(days, EmbeddedResources.ReadLengthPrefixedString(3732))
      Dim hours As Double = TimeSpan.FromDays(days).TotalHours()
      Me.checkByType(hours, EmbeddedResources.ReadLengthPrefixedString(3850))
      Dim minutes As Double = TimeSpan.FromHours(hours).TotalMinutes()
      Me.checkByType(minutes, EmbeddedResources.ReadLengthPrefixedString(8005))
      Dim seconds As Double = TimeSpan.FromMinutes(minutes).TotalSeconds
      Me.checkByType(seconds, EmbeddedResources.ReadLengthPrefixedString(8018))
      ' No unit exceeded 1 (zero, negative or very short spans), so a single fallback part and
      ' text are used.
      If Me.ouputStr = "" Then
        Me.r_struct.Add(EmbeddedResources.ReadLengthPrefixedString(8031), EmbeddedResources.ReadLengthPrefixedString(7217))
        Me.ouputStr = EmbeddedResources.ReadLengthPrefixedString(8052)
      End If
    Catch : End Try
  End Sub

  ''' <summary>
  ''' Only values strictly above 1 are shown. A span of exactly 1 day therefore reads as 24 hours.
  ''' The suffix is added only when the count is above 1.
  ''' </summary>
  Private Sub checkByType(ByRef ts As Double, ByVal d As String)
    If ts > 1 Then
      Dim i As Integer = CInt(Math.Floor(ts))
      Me.ouputStr &= (i & EmbeddedResources.ReadLengthPrefixedString(3488) & d & IIf(i > 1, EmbeddedResources.ReadLengthPrefixedString(8069), "") & EmbeddedResources.ReadLengthPrefixedString(3488))
      ' The key carries the same suffix as the text, so a count of 1 and a count of 2 land under
      ' different keys.
      Me.r_struct.Add(EmbeddedResources.ReadLengthPrefixedString(8072) & d & IIf(i > 1, EmbeddedResources.ReadLengthPrefixedString(8069), ""), CStr(i))
      ts -= i
    End If

  End Sub
#End Region

#Region " Public Properties "
  Public ReadOnly Property Text() As String
    Get
      Return Me.ouputStr.Trim
    End Get
  End Property

  Public ReadOnly Property Parts() As Dictionary(Of String, String)
    Get
      ' Returns the live dictionary, so changes made by callers show up here.
      Return Me.r_struct
    End Get
  End Property
  Private r_struct As Dictionary(Of String, String)
#End Region
End Class
End Namespace
