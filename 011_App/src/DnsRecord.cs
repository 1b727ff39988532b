/*
 * Base for parsed DNS resource records. A subclass is built with the record's MessageHeader, then
 * ReadFrom reads its data from the shared MemoryStream and sets the text that Description and
 * ToString return. ReadName decodes a domain name that may be compressed, so it must be given the
 * whole message stream, because compression pointers are absolute offsets into it. ReadString
 * decodes one length-prefixed string.
 */
using System;
using System.Text;
using System.IO;
using System.Diagnostics;

namespace App
{
    public abstract class DnsRecord : IPacket
    {
        protected MessageHeader header;
        protected string text;
        protected string label;

        internal DnsRecord()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DnsRecord"/> class.
        /// </summary>
        /// <param name="header">The header.</param>
        internal DnsRecord(MessageHeader header)
        {
            this.header = header;
        }

        /// <summary>
        /// Gets the header.
        /// </summary>
        public MessageHeader Header
        {
            get { return header; }
        }

        /// <summary>
        /// Gets the description.
        /// </summary>
        public string Description
        {
            get { return text; }
        }

        public string Footer
        {
            get { return label; }
        }

        /// <summary>
        /// Reads the record data from the given <see cref="MemoryStream" />.
        /// </summary>
        /// <param name="stream">The record data stream.</param>
        public virtual void ReadFrom(ref MemoryStream stream)
        {
            // By default the whole record data is read as one domain name.
            text = ReadName(ref stream);
        }

        internal static string ReadName(ref MemoryStream stream)
        {
            StringBuilder stringBuilder = new StringBuilder();
            // Pointers must point strictly before this start, so each jump moves backward and a
            // pointer loop cannot recurse forever.
            long nameStart = stream.Position;
            uint bits = (uint)stream.ReadByte();

            while (bits != 0)
            {
                // The top two bits of the length byte choose the case: 11 is a compression
                // pointer, 00 is a plain label, and 01 or 10 is rejected.
                uint compress = 192 & bits;

                if (compress != 0 && compress == 192)
                {
                    int mask = ~(3 << 6);
                    int bits1 = mask & (int)bits;
                    bits1 = bits1 << 8;
                    // This is a 14-bit offset built from the low six bits and the next byte, so
                    // the bytes 0xC1 0x02 give (1 << 8) + 2 = 258.
                    int offset = stream.ReadByte() + bits1;
                    if (offset < 0 || offset >= nameStart)
                    {
                        throw new InvalidOperationException(ResourceStrings.ReadString(355));
                    }
                    // The position is restored to just past the two pointer bytes, and the name
                    // ends there, since a pointer is always the last part of a name.
                    long currentPosition = stream.Position;
                    stream.Position = offset;
                    stringBuilder.Append(ReadName(ref stream));
                    stream.Position = currentPosition;
                    bits = 0;
                }
                else if (compress == 0)
                {
                    Debug.Assert(bits < 192, ResourceStrings.ReadString(284));
                    byte[] ascii = new byte[bits];
                    stream.Read(ascii, 0, (int)bits);
                    stringBuilder.Append(Encoding.ASCII.GetString(ascii) + ResourceStrings.ReadString(58));
                    bits = (uint)stream.ReadByte();
                }
                else
                {
                    throw new InvalidOperationException(ResourceStrings.ReadString(355));
                }
            }

            return stringBuilder.ToString();
        }

        internal string ReadString(ref MemoryStream stream)
        {
            StringBuilder stringBuilder = new StringBuilder();
            // The length is a single byte, so the string holds at most 255 bytes.
            int length = stream.ReadByte();
            byte[] data = new byte[length];
            stream.Read(data, 0, length);
            stringBuilder.Append(Encoding.ASCII.GetString(data));
            return stringBuilder.ToString();
        }

        public override string ToString()
        {
            return text;
        }
    }
}
