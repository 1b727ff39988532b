Imports System.Text
Imports App.TextHelpers

Public Class SupplyReportTests

    ''' <summary>
    ''' A report as the printer sends it: a busy frame holding the report header (command 0x5C,
    ''' report 0x83, version), then ready frames whose bytes after the flags are the report text.
    ''' </summary>
    Private Shared Function Report(ByVal text As String) As String
        Dim header As Byte() = {&HA5, 0, 5, &H20, 0, &H5C, &H83, 1}
        Dim frames As New StringBuilder(Encoding.GetEncoding(1252).GetString(header))
        ' A frame's size counts the flags, the byte after them and its text. Each frame holds at
        ' most seven characters, so its size stays under 10 and its hex digits read the same
        ' without the string table's number prefix.
        For start As Integer = 0 To text.Length - 1 Step 7
            Dim part As String = text.Substring(start, Math.Min(7, text.Length - start))
            frames.Append(Encoding.GetEncoding(1252).GetString(New Byte() {&HA5, 0, CByte(part.Length + 2), &H4, 0})).Append(part)
        Next
        Return frames.ToString()
    End Function

    <Fact>
    Public Sub ReportTextBecomesSupplyCounts()
        Dim parser As New ReportCommandParser(Encoding.GetEncoding(1252).GetBytes(Report("<lexmarkLifetimePageCount>1200</lexmarkLifetimePageCount>")))
        Assert.False(parser.HasError)
        Assert.True(parser.IsAvailable)
        Assert.Equal(ReportCommandParser.ReportedFlag.Ready, Assert.Single(parser.ReportedFlags))

        Dim values = New SupplyStatusReader().ParseSupplyText(Report("<lexmarkLifetimePageCount>1200</lexmarkLifetimePageCount>"))
        Assert.Equal("1200", values(".1.10")(0))
        Assert.Equal("1200", values("CYAN")(0))
        ' Yellow is the cyan and magenta totals combined; there is no magenta here.
        Assert.Equal("1200", values("YELLOW")(0))
        Assert.False(values.ContainsKey("MAGENTA"))
    End Sub

    ''' <summary>A supply's description is text: it is kept, and is no count to add up.</summary>
    <Fact>
    Public Sub SupplyDescriptionIsKeptAndNotCounted()
        Dim values = New SupplyStatusReader().ParseSupplyText(Report("<Supplies_Description_CYAN>Cyan Cartridge</Supplies_Description_CYAN>"))
        Assert.Equal("Cyan Cartridge", values(".1.1.3.1")(0))
        Assert.False(values.ContainsKey("MAGENTA"))
    End Sub

    ''' <summary>Text that is no XML, or a count that is no number, gives no values at all.</summary>
    <Fact>
    Public Sub BadReportsGiveNoValues()
        Assert.Empty(New SupplyStatusReader().ParseSupplyText(Report("<lexmarkLifetimePageCount>1200")))
        Assert.Empty(New SupplyStatusReader().ParseSupplyText(Report("<lexmarkLifetimePageCount>many</lexmarkLifetimePageCount>")))
        Assert.Throws(Of ArgumentNullException)(Function() New SupplyStatusReader().ParseSupplyText(Nothing))
    End Sub

    ''' <summary>
    ''' A parser that has read no frame yet is available, and a parse call reports whether it went
    ''' without error.
    ''' </summary>
    <Fact>
    Public Sub ParseCallsReportTheirOutcome()
        Dim parser As New ReportCommandParser()
        Assert.True(parser.IsAvailable)
        Assert.True(parser.ParseLenient(Encoding.GetEncoding(1252).GetBytes(Report("<a/>"))))
        Assert.True(New ReportCommandParser().ParseStrict(Encoding.GetEncoding(1252).GetBytes(Report("<a/>"))))
    End Sub

    ''' <summary>A reader used for a second report gives that report's values.</summary>
    <Fact>
    Public Sub ASecondReportOnTheSameReaderGivesItsValues()
        Dim reader As New SupplyStatusReader()
        reader.ParseSupplyText(Report("<lexmarkLifetimePageCount>1200</lexmarkLifetimePageCount>"))
        Dim values = reader.ParseSupplyText(Report("<lexmarkLifetimePageCount>1500</lexmarkLifetimePageCount>"))
        Assert.Equal("1500", values(".1.10")(0))
    End Sub

End Class
