Imports System.Threading
Imports Printing

''' <summary>The parsers, formatters and the pool the scan rests on, where no string table is needed.</summary>
Public Class RuleTests

    <Theory>
    <InlineData("0A02012C7E", False, 300)>
    <InlineData("0A0102012C7E", True, 300)>
    Public Sub PackedCounts_ReadsKeyLengthValueRecords(ByVal packed As String, ByVal hasMarker As Boolean, ByVal expected As Integer)
        Assert.Equal(expected, New PackedCounts(packed, hasMarker).Counts("0A"))
    End Sub

    ''' <summary>An analog (Option19) level stays out of 100 when it is updated.</summary>
    <Fact>
    Public Sub ProgressTracker_AnalogLevelStaysOutOf100()
        Dim tracker As New ProgressTracker("Toner", 40, 80, ParameterMap.ParameterKind.Option19)
        tracker.Update(30, 80, Nothing)
        Assert.Equal(100, tracker.Total)
        Assert.Equal(30.0, tracker.Percent)
    End Sub

    <Fact>
    Public Sub PackedCounts_NeedsTheTerminator()
        Assert.Empty(New PackedCounts("0A02012C", False).Counts)
    End Sub

    <Theory>
    <InlineData("AB12345,CD67890", "CD67890")>
    <InlineData("X|ABCD1234!Q", "ABCD1234")>
    <InlineData("AB-1234,toolongvalue", "")>
    Public Sub ExtractSerialNumber_PicksTheQualifyingField(ByVal raw As String, ByVal expected As String)
        Assert.Equal(expected, If(SerialNumberParser.ExtractSerialNumber(raw), ""))
    End Sub

    <Fact>
    Public Sub FormatTicks_GivesDaysHoursMinutesSeconds()
        Assert.Equal("1.01:01:01", NumberFormatter.FormatTicks(90061000000L))
    End Sub

    <Fact>
    Public Sub ClampToMinimum_RaisesOnlyLowWaits()
        Assert.Equal(20000, KeywordFilter.ClampToMinimum(15000))
        Assert.Equal(25000, KeywordFilter.ClampToMinimum(25000))
    End Sub

    ''' <summary>Cancelling with abort ends a running item; the pool then counts it as finished.</summary>
    <Fact>
    Public Sub Cancel_AbortsARunningItem()
        Dim running As New ManualResetEvent(False)
        Dim item As SmartThreadPool.WorkItem = SmartThreadPool.SmartThreadPool.QueueWorkItem(Sub(state)
                                                                                                   running.Set()
                                                                                                   Thread.Sleep(Timeout.Infinite)
                                                                                               End Sub, Nothing)
        Assert.True(running.WaitOne(10000))
        SmartThreadPool.SmartThreadPool.Cancel(item, True)
        For wait As Integer = 1 To 100
            If item.IsCompleted Then Exit For
            Thread.Sleep(50)
        Next
        Assert.True(item.IsCompleted)
        Assert.True(item.IsCanceled)
    End Sub

    ''' <summary>A function's last parameter can be picked.</summary>
    <Fact>
    Public Sub SelectListItems_PicksTheLastParameter()
        Assert.Equal(" c,", New PageFetcher(0).SelectListItems("function f(a, b, c) {", "3"))
    End Sub

End Class
