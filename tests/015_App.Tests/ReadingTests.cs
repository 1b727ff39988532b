using System.Collections.Generic;
using System.Text;
using App;
using Status = App.Common2.Enum;
using DalmeBex.DCA.Common.ScanData;
using Xunit;

public class ReadingTests
{
    static MeterReading Reading(decimal value, Status status)
    {
        return new MeterReading { Value = value, Status = status };
    }

    static OidEntry Entry(string oid, string value, Status status)
    {
        return new OidEntry(oid) { RawValue = value == null ? null : Encoding.ASCII.GetBytes(value), Status = status };
    }

    class Readings : ReadingCollection
    {
        readonly SnmpDelegates.VariableGetter getter;

        public Readings(SnmpDelegates.VariableGetter getter) : base("", false, getter, null, "")
        {
            this.getter = getter;
        }

        public override void Load()
        {
            SetFirstAvailable(MeterKey.PrintTotal, getter, "1.1", "1.2", "1.3");
            SetFirstPositiveNonZero(MeterKey.CopierTotal, getter, "1.4", "1.2");
        }
    }

    [Fact]
    public void MeterArithmeticStatusRules()
    {
        MeterReading diff = MeterReading.Subtract(Reading(8, Status.Success), Reading(5, Status.Success));
        Assert.Equal(3m, diff.TypedValue);
        Assert.Equal(Status.Success, diff.Status);
        Assert.Equal(Status.Failed, MeterReading.Subtract(Reading(5, Status.Success), Reading(8, Status.Success)).Status);

        MeterReading sum = MeterReading.Add(new MeterReading(), Reading(4, Status.Success));
        Assert.Equal(4m, sum.TypedValue);
        Assert.Equal(Status.Success, sum.Status);
        Assert.Equal(Status.Unknown, MeterReading.Add(new MeterReading(), new MeterReading()).Status);
        Assert.Equal(Status.Failed, MeterReading.Add(Reading(-1, Status.Success), Reading(4, Status.Success)).Status);
    }

    [Fact]
    public void ReadingFromEntryNormalisesOidAndConvertsValue()
    {
        OidEntry entry = Entry(" .1.3.6.1.2.1.43.10.2.1.4.1.1", "1234", Status.Success);
        Assert.Equal("1.3.6.1.2.1.43.10.2.1.4.1.1", entry.OidString);
        Assert.Equal("31 32 33 34", entry.HexValue);
        Assert.Equal(1234m, new MeterReading(entry).TypedValue);
        Assert.Equal(Status.Failed, new MeterReading(Entry("1.2", "n/a", Status.Success)).Status);
    }

    [Fact]
    public void CollectionTakesFirstReadAndComparesValues()
    {
        Dictionary<string, OidEntry> device = new Dictionary<string, OidEntry>
        {
            { "1.1", Entry("1.1", null, Status.Unknown) },
            { "1.2", Entry("1.2", "0", Status.Success) },
            { "1.3", Entry("1.3", "7", Status.Success) },
            { "1.4", Entry("1.4", "-2", Status.Success) }
        };
        Readings readings = new Readings((oid, postfix) => device[oid]);
        readings.Load();

        Assert.Equal(0m, readings[MeterKey.PrintTotal].TypedValue);
        Assert.Equal(0m, readings[MeterKey.CopierTotal].TypedValue);
        Assert.True(readings.SameReadings(new Dictionary<MeterKey, decimal> { { MeterKey.PrintTotal, 0 }, { MeterKey.CopierTotal, 0 } }));
        Assert.False(readings.SameReadings(new Dictionary<MeterKey, decimal> { { MeterKey.PrintTotal, 0 } }));

        readings.AddReadings(new Dictionary<MeterKey, decimal> { { MeterKey.ScanTotal, -5 } });
        Assert.Equal(Status.Failed, readings[MeterKey.ScanTotal].Status);
    }

    [Fact]
    public void CompositeKeysMatchOnAllFields()
    {
        CompositeKey a = new CompositeKey("model", Entry("1.3.6.1.2.1.1.1.0", "LaserJet", Status.Success)) { Description = "sysDescr" };
        CompositeKey b = new CompositeKey("model", Entry("1.3.6.1.2.1.1.1.0", "LaserJet", Status.Success)) { Description = "sysDescr" };
        Assert.Equal(a, b);
        Assert.Equal(a.GetHashCode(), b.GetHashCode());

        b.Status = Status.Failed;
        Assert.NotEqual(a, b);
        Assert.Contains("LaserJet", a.ToString());
    }
}
