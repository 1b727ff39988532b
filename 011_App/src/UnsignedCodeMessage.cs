/*
 * Body is a big-endian unsigned 16-bit code followed by a name. Both are kept and combined into
 * the display text.
 */
using System;
using System.IO;

namespace App
{
    public sealed class UnsignedCodeMessage : DnsRecord
    {
        internal UnsignedCodeMessage(MessageHeader r) : base(r) { }

        private UInt16 code;
        public UInt16 Code { get { return this.code; } }

        private string codeText;
        public string Text { get { return this.codeText; } }
        public override void ReadFrom(ref MemoryStream stream)
        {
            byte[] buffer = new byte[2];
            stream.Read(buffer, 0, 2);
            // NetworkToHostOrder has no UInt16 overload, so the value goes through Int16 and back
            // unchanged in bit pattern. For example, wire bytes FF FE give 65534, not -2.
            this.code = (UInt16)System.Net.IPAddress.NetworkToHostOrder((Int16)System.BitConverter.ToUInt16(buffer, 0));

            this.codeText = DnsRecord.ReadName(ref stream);
            this.text = ResourceStrings.ReadString(1063) + this.code + ResourceStrings.ReadString(1088) + this.codeText;
        }
    }
}
