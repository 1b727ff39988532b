/*
 * Body is a big-endian signed 16-bit code followed by a name. Both are kept and combined into the
 * display text.
 */
using System;
using System.IO;

namespace App
{
    public sealed class SignedCodeMessage : DnsRecord
    {
        internal SignedCodeMessage(MessageHeader r) : base(r) { }

        private Int16 code;
        public Int16 Code { get { return this.code; } }

        private string codeText;
        public string Text { get { return this.codeText; } }

        public override void ReadFrom(ref MemoryStream stream)
        {
            byte[] array = new byte[2];
            stream.Read(array, 0, 2);
            // Because the code is signed, wire bytes with the high bit set come out negative; for
            // example, FF FE gives -2.
            this.code = System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt16(array, 0));

            this.codeText = DnsRecord.ReadName(ref stream);
            this.text = ResourceStrings.ReadString(990) + this.code + ResourceStrings.ReadString(1021) + this.codeText;
        }
    }
}
