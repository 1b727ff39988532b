using App.Validation;
using DalmeBex.DCA.Common.ScanData;
using Xunit;

public class MeterTests
{
    static MeterExpression Count(decimal value)
    {
        return new MeterExpression(new OidNode("1.3.6.1", value.ToString(), OidConstants.Enum.Valid));
    }

    [Fact]
    public void ColourDeviceTotalsAddTheMetersRead()
    {
        MeterScanner scanner = new MeterScanner("device", false, null, null);
        scanner[MeterKey.CopiesBlack] = Count(10);
        scanner[MeterKey.CopiesBlackLarge] = Count(5);
        scanner[MeterKey.PrintsFullColor] = Count(100);
        scanner[MeterKey.PrintsBlack] = Count(50);
        scanner[MeterKey.DuplexBlack] = Count(7);
        scanner.ComputeCalculatedMeters();

        Assert.Equal(15m, scanner.CalculatedMeters[MeterKey.CopiesBlackTotal].Value);
        Assert.Equal(150m, scanner.CalculatedMeters[MeterKey.PrintsTotal].Value);
        Assert.Equal(265m, scanner.CalculatedMeters[MeterKey.TotalCount].Value);
        Assert.Equal(65m, scanner.CalculatedMeters[MeterKey.BlackCount].Value);
        Assert.Equal(7m, scanner.CalculatedMeters[MeterKey.DuplexTotal].Value);
        Assert.False(scanner.CalculatedMeters.ContainsKey(MeterKey.PrintsFullColor));
        Assert.False(scanner.CalculatedMeters.ContainsKey(MeterKey.FaxTotal));
    }

    [Fact]
    public void MonochromeColourIsTotalLessBlackAndDeviceDuplexStopsOnlyTheDuplexTotal()
    {
        MeterScanner scanner = new MeterScanner("device", false, null, null) { IsMonochrome = true };
        scanner[MeterKey.TotalCount] = Count(1200);
        scanner[MeterKey.BlackCount] = Count(1150);
        scanner[MeterKey.DuplexTotal] = Count(3);
        scanner[MeterKey.FaxSent] = Count(4);
        scanner.ComputeCalculatedMeters();

        Assert.Equal(50m, scanner.CalculatedMeters[MeterKey.ColorCount].Value);
        Assert.Equal(4m, scanner.CalculatedMeters[MeterKey.FaxTotal].Value);
        Assert.False(scanner.CalculatedMeters.ContainsKey(MeterKey.DuplexTotal));
    }

    [Fact]
    public void ColourDeviceWithoutColourMetersCountsTotalLessBlack()
    {
        MeterScanner scanner = new MeterScanner("device", false, null, null);
        scanner[MeterKey.TotalCount] = Count(1200);
        scanner[MeterKey.BlackCount] = Count(1150);
        scanner.ComputeCalculatedMeters();

        Assert.Equal(50m, scanner.CalculatedMeters[MeterKey.ColorCount].Value);
    }

    [Fact]
    public void MeterNamesAndLabels()
    {
        Assert.Equal(MeterKey.NotSet, MeterKeyConverter2.ParseMeterKey("no such meter"));
        Assert.Equal("S Life", MeterKeyConverter2.GetMeterKeyLabel(MeterKey.SLife));
        Assert.Equal("", MeterKeyConverter2.GetMeterKeyLabel(MeterKey.NotSet));
        Assert.Equal(MeterKey.Unknown, MeterKeyConverter.ParseMeterKey(" ", "17"));
    }

    [Fact]
    public void ClassifiersRejectEmptyText()
    {
        Assert.False(KeywordValidator.MatchesPrimaryTerms(""));
        Assert.False(KeywordValidator.MatchesQuaternaryTerms(null));
        Assert.False(ModelKeywordClassifier.HasPrimaryKeyword(" "));
        Assert.False(ProductNameFilter.IsProductNameMatch(null));
        Assert.False(PrinterFamilyFilter.IsFamilyNameMatch(""));
        Assert.Equal("", MatchFormatter.FormatMatch("", "text"));
    }
}
