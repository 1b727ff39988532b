using System;
using System.Net;
using NetworkAddressing;
using Xunit;

public class IpRangeTests
{
    [Fact]
    public void HostRangeOfSubnetSkipsNetworkAndBroadcast()
    {
        Assert.Equal("192.168.1.1 - 192.168.1.254",
            IpRangeUtils.ToIpRangeString(IPAddress.Parse("192.168.1.77"), IPAddress.Parse("255.255.255.0")));
    }

    [Fact]
    public void BroadcastNetworkAndSameSubnet()
    {
        IPAddress ip = IPAddress.Parse("10.1.2.3"), mask = IPAddress.Parse("255.255.0.0");

        Assert.Equal(IPAddress.Parse("10.1.255.255"), IpRangeUtils.ComputeBroadcastAddress(ip, mask));
        Assert.Equal(IPAddress.Parse("10.1.0.0"), IpRangeUtils.BitwiseAnd(ip, mask));
        Assert.True(IpRangeUtils.IsInSameNetwork(ip, IPAddress.Parse("10.1.200.9"), mask));
        Assert.False(IpRangeUtils.IsInSameNetwork(ip, IPAddress.Parse("10.2.0.1"), mask));
    }

    [Fact]
    public void BadInputs()
    {
        Assert.Throws<ArgumentNullException>(() => IpRangeUtils.ToIpRangeString(null, IPAddress.Parse("255.0.0.0")));
        Assert.Throws<ArgumentException>(() => IpRangeUtils.ToIpRangeString(IPAddress.IPv6Loopback, IPAddress.Parse("255.0.0.0")));
        Assert.Null(IpRangeUtils.ComputeBroadcastAddress(IPAddress.IPv6Loopback, IPAddress.Parse("255.0.0.0")));
        Assert.False(IpRangeUtils.IsInSameNetwork(null, IPAddress.Loopback, IPAddress.Parse("255.0.0.0")));
    }

    [Fact]
    public void VersionFormatsWithDotsAndBlankDoesNotParse()
    {
        Assert.Equal("10.0.2", VersionHelper.FormatVersion(new uint[] { 10, 0, 2 }));
        Assert.Null(VersionHelper.ParseVersion(" . "));
        Assert.Null(VersionHelper.ParseVersion(null));
    }
}
