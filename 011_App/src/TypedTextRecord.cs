using System.Text;
using System.IO;

namespace App
{
    public sealed class TypedTextRecord : DnsRecord
    {
        public enum TextKind : byte
        {
            Standard = 1,
            Alternate = 2,
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TypedTextRecord"/> class.
        /// </summary>
        /// <param name="header">The header.</param>
        internal TypedTextRecord(MessageHeader header) : base(header) { }

        public string Text { get; private set; }
        public TextKind Kind { get; private set; }

        /// <summary>
        /// Reads the record data from the given <see cref="MemoryStream" />.
        /// </summary>
        /// <param name="stream">The record data stream.</param>
        public override void ReadFrom(ref MemoryStream stream)
        {
            byte[] rdata = new byte[Header.DataLength - 1];
            Kind = (TextKind)(byte)stream.ReadByte();
            stream.Read(rdata, 0, Header.DataLength - 1);
            Text = Encoding.ASCII.GetString(rdata);
            text = ResourceStrings.ReadString(545) + Text + ResourceStrings.ReadString(564) + Kind;
        }
    }

    public sealed class DomainPairRecord : DnsRecord
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DomainPairRecord"/> class.
        /// </summary>
        /// <param name="header">The header.</param>
        internal DomainPairRecord(MessageHeader header) : base(header) { }

        /// <summary>
        /// Reads the record data from the given <see cref="MemoryStream" />.
        /// </summary>
        /// <param name="stream">The record data stream.</param>
        public override void ReadFrom(ref MemoryStream stream)
        {
            First = ReadString(ref stream);
            Second = ReadString(ref stream);
            text = ResourceStrings.ReadString(598) + First + ResourceStrings.ReadString(609) + Second;
        }

        public string First
        {
            get;
            private set;
        }

        public string Second
        {
            get;
            private set;
        }
    }
}
