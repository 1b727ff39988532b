Imports System.Text.RegularExpressions
Imports Utilities

Public Class RulesTests

    ''' <summary>A PIN is normalised (upper case, no dashes, I to L, O to 0), grouped on output and checked for length.</summary>
    <Fact>
    Public Sub PinCodeRules()
        Assert.Equal("ABCD-EFGH", New PinCode(8, "abcd-efgh").ToString())
        Assert.Equal("0L1L00", New PinCode(6, "ol1ioo").Value)
        Assert.True(New PinCode(6, "abc-def") = New PinCode(6, "ABCDEF"))
        Assert.Matches("^[A-HJ-NP-Z0]{4}[0-9]{3}$", New PinCode(7, PinCode.PinStyle.Mixed).Value)
        Assert.Throws(Of ArgumentException)(Function() New PinCode(8, "abc"))
        Assert.Throws(Of ArgumentException)(Function() New PinCode(2))
    End Sub

    Private Shared Function Version(ParamArray parts As Object()) As SemanticVersion
        Dim v As New SemanticVersion(Nothing)
        v.Parts = New List(Of Object)(parts)
        Return v
    End Function

    ''' <summary>Parts compare as numbers, a trailing zero makes no difference, and release levels rank Alpha, Beta, RC.</summary>
    <Fact>
    Public Sub SemanticVersionOrder()
        Assert.True(Version("1", "2") < Version("1", "10"))
        Assert.True(Version("1", "2") = Version("1", "2", "0"))
        Assert.True(Version("2", "0", SemanticVersion.ReleaseLevel.Alpha) < Version("2", "0", SemanticVersion.ReleaseLevel.Beta))
        Assert.True(Version("2", "0", SemanticVersion.ReleaseLevel.RC) > Version("2", "0", SemanticVersion.ReleaseLevel.Beta))
        Assert.True(New SemanticVersion("") = Version(0, 0, 0, 0, SemanticVersion.ReleaseLevel.Alpha, 0))
    End Sub

    <Fact>
    Public Sub IPAddressRangeCrossesOctets()
        Dim range As New IPAddressRange("192.168.0.254", "192.168.1.1")
        Assert.Equal(4L, range.AddressCount)
        Dim listed As New List(Of String)
        For Each address As Object In range
            listed.Add(address.ToString())
        Next
        Assert.Equal({"192.168.0.254", "192.168.0.255", "192.168.1.0", "192.168.1.1"}, listed)
    End Sub

    ''' <summary>The last Friday of each month, from a start in mid January.</summary>
    <Fact>
    Public Sub MonthlyRuleFindsNthWeekday()
        Dim rule As New MonthlyRecurrence2(MonthlyRecurrence2.OffsetValue.Last, DayOfWeek.Friday, 1, #1/10/2024 9:00:00 AM#)
        Assert.Equal(#1/26/2024 9:00:00 AM#, rule.NextOccurrence(#1/1/2024#))
        Assert.Equal(#2/23/2024 9:00:00 AM#, rule.NextOccurrence(#2/1/2024#))
        Dim second As New MonthlyRecurrence2(MonthlyRecurrence2.OffsetValue.Second, DayOfWeek.Monday, 2, #1/10/2024 9:00:00 AM#)
        Assert.Equal(#3/11/2024 9:00:00 AM#, second.NextOccurrence(#1/1/2024#))
        Assert.Throws(Of RecurrenceRule.RecurrenceException)(Function() New MonthlyRecurrence2(MonthlyRecurrence2.OffsetValue.First, DayOfWeek.Monday, 0, Now))
    End Sub

    ''' <summary>Daily, weekly and day-of-month rules step from the start date and keep its time of day.</summary>
    <Fact>
    Public Sub OtherRulesStepFromStart()
        Assert.Equal(#1/7/2024 8:00:00 AM#, New DailyRecurrence(3, #1/1/2024 8:00:00 AM#).NextOccurrence(#1/5/2024#))
        Assert.Equal(#1/22/2024 10:00:00 AM#, New WeeklyRecurrence(2, DayOfWeek.Monday, #1/3/2024 10:00:00 AM#).NextOccurrence(#1/9/2024#))
        Assert.Equal(#2/29/2024 7:00:00 AM#, New MonthlyRecurrence(31, 1, #1/15/2024 7:00:00 AM#).NextOccurrence(#2/1/2024#))
        Assert.Equal(#1/1/2024 3:00:00 AM#, New HourlyRecurrence(3, 60, #1/1/2024#).NextOccurrence(#1/1/2024 1:00:00 AM#))
        Assert.Equal(DateTime.MaxValue, New NeverRecurrence(#1/1/2024#).NextOccurrence(#1/1/2024#))
        Assert.Throws(Of RecurrenceRule.RecurrenceException)(Function() New DailyRecurrence(0, Now))
    End Sub

    ''' <summary>A rule is unequal to Nothing and to other types, and takes no interval that never moves on.</summary>
    <Fact>
    Public Sub RuleEqualsOthersAndIntervalChecks()
        Dim rule As New MonthlyRecurrence2(MonthlyRecurrence2.OffsetValue.First, DayOfWeek.Monday, 1, #1/10/2024 9:00:00 AM#)
        Assert.False(rule.Equals(CObj(Nothing)))
        Assert.False(rule.Equals(CObj("FREQ=MONTHLY")))
        Assert.Throws(Of RecurrenceRule.RecurrenceException)(Sub() rule.Interval = 0)
    End Sub

    ''' <summary>Beta ranks between Alpha and RC, and a non-zero inner extra part orders two versions.</summary>
    <Fact>
    Public Sub SemanticVersionRanksBetaAndExtraParts()
        Assert.True(Version("2", "0", SemanticVersion.ReleaseLevel.Beta) < Version("2", "0", SemanticVersion.ReleaseLevel.RC))
        Assert.True(Version("2", "0", SemanticVersion.ReleaseLevel.Beta) > Version("2", "0", SemanticVersion.ReleaseLevel.Alpha))
        Assert.True(Version("1", "2") < Version("1", "2", "3", "0"))
        Assert.True(Version("1", "2", "3", "0") > Version("1", "2"))
    End Sub

End Class
