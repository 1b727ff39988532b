Imports System.IO
Imports Agent.Activation

Public Class ScanListImportTests

    ''' <summary>
    ''' A scan list written as the console's export writes it, one entry a line, host names
    ''' included, reads back whole; a malformed address and a blank line are refused.
    ''' </summary>
    <Fact>
    Public Sub ExportedListWithHostNamesImportsBackWhole()
        Dim entries As String() = {"printer01.example", "Office-Printer", "192.0.2.10", "(printer02.example)", "10.0.0.*", "192.0.2.20-192.0.2.30"}
        Dim list As String = Path.GetTempFileName()
        File.WriteAllLines(list, entries.Select(Function(e) AddressRule.Parse(e).ToString()).Concat({"10.0.0.300", ""}))
        Dim result As RuleFileParser.ReadResult = RuleFileParser.ReadRules(list)
        File.Delete(list)
        Assert.Equal(entries, result.Rules.Select(Function(r) r.ToString()).ToArray())
        Assert.Equal({"10.0.0.300", ""}, result.RawLines.ToArray())
    End Sub

    ''' <summary>
    ''' The items that the import's refusal message names: host names that end with "." or "-",
    ''' addresses out of range and ranges whose first address is the larger.
    ''' </summary>
    <Fact>
    Public Sub ItemsTheRefusalMessageNamesAreRefused()
        Dim list As String = Path.GetTempFileName()
        File.WriteAllLines(list, {"127.0.0.5", "300.1.1.1", "10.0.0.5-", "10.11.0.1-10.0.0.1", "badhost.", "printsrv.example.lan"})
        Dim result As RuleFileParser.ReadResult = RuleFileParser.ReadRules(list)
        File.Delete(list)
        Assert.Equal({"127.0.0.5", "printsrv.example.lan"}, result.Rules.Select(Function(r) r.ToString()).ToArray())
        Assert.Equal({"300.1.1.1", "10.0.0.5-", "10.11.0.1-10.0.0.1", "badhost."}, result.RawLines.ToArray())
    End Sub

End Class
