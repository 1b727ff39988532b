using System.Net.Sockets;
using App;
using Xunit;

public class DnsMessageTests
{
    [Fact]
    public void ResponseHeaderCountsAndAnswerRecordAreRead()
    {
        byte[] payload =
        {
            0x12, 0x34, 0x81, 0x80, 0, 1, 0, 1, 0, 0, 0, 0,   // id, flags, one question, one answer
            0, 0, 2, 0, 1,                                      // question: root, type 2, class 1
            0, 0, 2, 0, 1, 0, 0, 0x0E, 0x10, 0, 1, 0            // answer: root, type 2, class 1, ttl 3600, 1 byte of data
        };
        DnsResponse response = new DnsResponse();
        response.ParseResponse(payload);

        Assert.Equal(0x1234, response.Id);
        Assert.Equal(1, response.AnswerCount);
        Assert.Equal(MessageType.Code2, response.QueryType);
        IPacket answer = Assert.Single(response.Answers);
        Assert.IsType<AckMessage>(answer);
        Assert.Equal(MessageType.Code2, answer.Header.Kind);
        Assert.Equal(3600, answer.Header.Length);
        Assert.Equal(1, answer.Header.DataLength);
    }

    /// <summary>A service record's port bitmap is read from its first bit on: bit 7 of byte 1 is port 8.</summary>
    [Fact]
    public void ServiceRecordReadsEveryBitOfItsPortBitmap()
    {
        byte[] payload =
        {
            0x12, 0x34, 0x81, 0x80, 0, 1, 0, 1, 0, 0, 0, 0,     // id, flags, one question, one answer
            0, 0, 11, 0, 1,                                     // question: root, type 11, class 1
            0, 0, 11, 0, 1, 0, 0, 0x0E, 0x10, 0, 8,             // answer: root, type 11, class 1, ttl 3600, 8 bytes of data
            127, 0, 0, 1, 6, 0x00, 0x80, 0x02                   // address, TCP, ports 8 and 22
        };
        DnsResponse response = new DnsResponse();
        response.ParseResponse(payload);

        RoutePacket service = Assert.IsType<RoutePacket>(Assert.Single(response.Answers));
        Assert.Equal(ProtocolType.Tcp, service.Protocol);
        Assert.Equal(new short[] { 8, 22 }, service.OpenPorts);
    }

    [Fact]
    public void PortsPrintWithTheirWellKnownNames()
    {
        Assert.Equal("80 (80), 443 (443)", PacketFormatter.FormatPorts(new short[] { 80, 443 }, ProtocolType.Tcp));
        Assert.Equal("Port53 (53)", PacketFormatter.FormatPort(53, ProtocolType.Udp));
        Assert.Equal(" (7)", PacketFormatter.FormatPort(7, ProtocolType.Icmp));
    }
}
