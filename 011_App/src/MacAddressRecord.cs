/*
 * Three record types, each overriding ReadFrom to set text to a resource prefix followed by the
 * parsed values. MacAddressRecord reads four raw bytes, PrefixedRecord reuses the base name
 * parsing, and StringPairRecord reads two length-prefixed strings in order.
 */
using System.IO;

namespace App
{
    public sealed class MacAddressRecord : DnsRecord, IPacket
    {
        internal MacAddressRecord(MessageHeader header) : base(header) { }

        public override void ReadFrom(ref MemoryStream stream)
        {
            // Each byte is written as its decimal value, so the bytes 10 0 0 1 give 10, 0, 0 and 1
            // joined by the separator.
            Address = stream.ReadByte() + ResourceStrings.ReadString(58)
                + stream.ReadByte() + ResourceStrings.ReadString(58)
                + stream.ReadByte() + ResourceStrings.ReadString(58)
                + stream.ReadByte();
            text = ResourceStrings.ReadString(545) + Address;
        }

        public string Address { get; private set; }
    }

    public sealed class PrefixedRecord : DnsRecord
    {
        internal PrefixedRecord(MessageHeader header) : base(header) { }

        public override void ReadFrom(ref MemoryStream stream)
        {
            // The name is read first so the prefix can be put in front of it.
            base.ReadFrom(ref stream);
            text = ResourceStrings.ReadString(585) + text;
        }
    }

    public sealed class StringPairRecord : DnsRecord
    {
        internal StringPairRecord(MessageHeader header) : base(header) { }

        public override void ReadFrom(ref MemoryStream stream)
        {
            First = ReadString(ref stream);
            Second = ReadString(ref stream);
            text = ResourceStrings.ReadString(622) + First + ResourceStrings.ReadString(651) + Second;
        }

        public string First { get; private set; }
        public string Second { get; private set; }
    }
}
