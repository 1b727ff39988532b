// Stands for SnmpSharpNet's SMI value types (AsnType, Integer32, UInteger32, Counter32, Gauge32,
// TimeTicks, Counter64, OctetString, Opaque, Null, IpAddress, the v2c no-such/end-of-view markers)
// and SnmpConstants: each value knows its BER tag and its BER content.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;

namespace SnmpSharpNet
{
    public static class SnmpConstants
    {
        public const byte SMI_INTEGER = 0x02;
        public const byte SMI_STRING = 0x04;
        public const byte SMI_NULL = 0x05;
        public const byte SMI_OBJECTID = 0x06;
        public const byte SMI_IPADDRESS = 0x40;
        public const byte SMI_COUNTER32 = 0x41;
        public const byte SMI_GAUGE32 = 0x42;
        public const byte SMI_TIMETICKS = 0x43;
        public const byte SMI_OPAQUE = 0x44;
        public const byte SMI_COUNTER64 = 0x46;
        public const byte SMI_NOSUCHOBJECT = 0x80;
        public const byte SMI_NOSUCHINSTANCE = 0x81;
        public const byte SMI_ENDOFMIBVIEW = 0x82;

        public static string GetTypeName(byte type)
        {
            switch (type)
            {
                case SMI_INTEGER: return "Integer32";
                case SMI_STRING: return "OctetString";
                case SMI_NULL: return "Null";
                case SMI_OBJECTID: return "ObjectId";
                case SMI_IPADDRESS: return "IPAddress";
                case SMI_COUNTER32: return "Counter32";
                case SMI_GAUGE32: return "Gauge32";
                case SMI_TIMETICKS: return "TimeTicks";
                case SMI_OPAQUE: return "Opaque";
                case SMI_COUNTER64: return "Counter64";
                case SMI_NOSUCHOBJECT: return "noSuchObject";
                case SMI_NOSUCHINSTANCE: return "noSuchInstance";
                case SMI_ENDOFMIBVIEW: return "endOfMibView";
                default: return "Unknown";
            }
        }
    }

    public abstract class AsnType
    {
        protected byte _asnType;

        public byte Type { get { return _asnType; } }

        internal abstract byte[] Content();

        internal void Encode(List<byte> buf)
        {
            Ber.Tlv(buf, _asnType, Content());
        }
    }

    public class Integer32 : AsnType
    {
        public int Value { get; }

        public Integer32(int value) { _asnType = SnmpConstants.SMI_INTEGER; Value = value; }
        public Integer32(string value) : this(int.Parse(value)) { }

        internal override byte[] Content() { return Ber.Signed(Value); }
        public override string ToString() { return Value.ToString(); }
    }

    public class UInteger32 : AsnType
    {
        public uint Value { get; }

        protected UInteger32(byte type, uint value) { _asnType = type; Value = value; }
        public UInteger32(string value) : this(SnmpConstants.SMI_GAUGE32, uint.Parse(value)) { }

        internal override byte[] Content() { return Ber.Unsigned(Value); }
        public override string ToString() { return Value.ToString(); }
    }

    public class Counter32 : UInteger32
    {
        public Counter32(uint value) : base(SnmpConstants.SMI_COUNTER32, value) { }
        public Counter32(string value) : this(uint.Parse(value)) { }
    }

    public class Gauge32 : UInteger32
    {
        public Gauge32(uint value) : base(SnmpConstants.SMI_GAUGE32, value) { }
        public Gauge32(string value) : this(uint.Parse(value)) { }
    }

    /// <summary>Hundredths of a second.</summary>
    public class TimeTicks : UInteger32
    {
        public TimeTicks(uint value) : base(SnmpConstants.SMI_TIMETICKS, value) { }
        public TimeTicks(string value) : this(uint.Parse(value)) { }

        public long Milliseconds { get { return (long)Value * 10; } }
    }

    public class Counter64 : AsnType
    {
        public ulong Value { get; }

        public Counter64(ulong value) { _asnType = SnmpConstants.SMI_COUNTER64; Value = value; }
        public Counter64(string value) : this(ulong.Parse(value)) { }

        internal override byte[] Content() { return Ber.Unsigned(Value); }
        public override string ToString() { return Value.ToString(); }
    }

    public class OctetString : AsnType
    {
        private byte[] data;

        public OctetString(byte[] value) { _asnType = SnmpConstants.SMI_STRING; data = value ?? new byte[0]; }
        public OctetString(string value) : this(Encoding.UTF8.GetBytes(value ?? "")) { }

        public int Length { get { return data.Length; } }

        public void Set(byte[] value) { data = value ?? new byte[0]; }
        public void Set(string value) { Set(Encoding.UTF8.GetBytes(value ?? "")); }

        public byte[] ToArray() { return (byte[])data.Clone(); }

        public static explicit operator byte[](OctetString value) { return value.ToArray(); }

        /// <summary>True when the bytes hold a control character other than tab, CR and LF, so they don't read as text.</summary>
        public bool IsHex
        {
            get { return data.Any(b => (b < 0x20 && b != 9 && b != 10 && b != 13) || b == 0x7F); }
        }

        /// <summary>The bytes as two hex digits each, separated by spaces.</summary>
        public string ToHexString() { return BitConverter.ToString(data).Replace('-', ' '); }

        internal override byte[] Content() { return data; }
        public override string ToString() { return IsHex ? ToHexString() : Encoding.UTF8.GetString(data); }
    }

    public class Opaque : OctetString
    {
        public Opaque(byte[] value) : base(value) { _asnType = SnmpConstants.SMI_OPAQUE; }
        public Opaque(string value) : base(value) { _asnType = SnmpConstants.SMI_OPAQUE; }
    }

    public class Null : AsnType
    {
        public Null() { _asnType = SnmpConstants.SMI_NULL; }

        internal override byte[] Content() { return new byte[0]; }
        public override string ToString() { return "Null"; }
    }

    /// <summary>The v2c answers noSuchObject, noSuchInstance and endOfMibView.</summary>
    public class V2Error : Null
    {
        public V2Error(byte type) { _asnType = type; }

        public override string ToString() { return SnmpConstants.GetTypeName(_asnType); }
    }

    public class IpAddress : AsnType
    {
        private readonly byte[] data;

        internal IpAddress(byte[] value) { _asnType = SnmpConstants.SMI_IPADDRESS; data = value; }

        /// <summary>A dotted IPv4 address or a host name.</summary>
        public IpAddress(string value)
            : this(IPAddress.TryParse(value, out IPAddress ip) ? ip.GetAddressBytes()
                   : Dns.GetHostAddresses(value).First(a => a.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork).GetAddressBytes()) { }

        public static explicit operator IPAddress(IpAddress value) { return new IPAddress(value.data); }

        internal override byte[] Content() { return data; }
        public override string ToString() { return string.Join(".", data); }
    }
}
