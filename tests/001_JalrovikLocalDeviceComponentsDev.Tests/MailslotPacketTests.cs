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
    public void DisconnectPacketIsTypeAndZeroLength()
    {
        Assert.Equal(new byte[] { 4, 0, 0, 0, 0, 0, 0, 0 }, new MailslotPacket(MailslotPacket.PacketType.Disconnect).Bytes);
    }
}
