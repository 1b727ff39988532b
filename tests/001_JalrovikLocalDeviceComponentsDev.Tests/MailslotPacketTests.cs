using System;
using System.Text;
using Jalrovik.LocalDeviceComponents.DeviceAccessor;
using Xunit;

public class MailslotPacketTests
{
    [Fact]
    public void CommandPacketIsTypeThenUtf8ByteCountThenText()
    {
        byte[] bytes = new MailslotPacket("@PJL ECHO é").Bytes;

        Assert.Equal(2u, BitConverter.ToUInt32(bytes, 0));
        Assert.Equal(12u, BitConverter.ToUInt32(bytes, 4));
        Assert.Equal("@PJL ECHO é", Encoding.UTF8.GetString(bytes, 8, bytes.Length - 8));
    }

    [Fact]
    public void InitializePacketHoldsEachNameAsZeroEndedUtf16()
    {
        byte[] bytes = new MailslotPacket("Büro", "LM1", "slot").Bytes;

        Assert.Equal(0u, BitConverter.ToUInt32(bytes, 0));
        Assert.Equal(8u, BitConverter.ToUInt32(bytes, 4));
        Assert.Equal("LM1\0", Encoding.Unicode.GetString(bytes, 8, 8));
        Assert.Equal(10u, BitConverter.ToUInt32(bytes, 16));
        Assert.Equal("slot\0", Encoding.Unicode.GetString(bytes, 20, 10));
        Assert.Equal(10u, BitConverter.ToUInt32(bytes, 30));
        Assert.Equal("Büro\0", Encoding.Unicode.GetString(bytes, 34, 10));
        Assert.Equal(44, bytes.Length);
    }

    [Fact]
    public void DisconnectPacketIsTypeAndZeroLength()
    {
        Assert.Equal(new byte[] { 4, 0, 0, 0, 0, 0, 0, 0 }, new MailslotPacket(MailslotPacket.PacketType.Disconnect).Bytes);
    }
}
