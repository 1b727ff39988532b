/*
 * Body is two consecutive names read with DnsRecord.ReadName. They are exposed as Title and Body
 * and joined into the display text.
 */
using System.IO;

namespace App
{
    public sealed class TextMessage : DnsRecord
    {
        private string cpu;
        private string os;


        internal TextMessage(MessageHeader r) : base(r) { }

        public string Title { get { return this.cpu; } }
        public string Body { get { return this.os; } }

        public override void ReadFrom(ref MemoryStream stream)
        {
            this.cpu = DnsRecord.ReadName(ref stream);
            this.os = DnsRecord.ReadName(ref stream);

            // Each name is preceded by its own resource-string label in the inherited text field.
            this.text = ResourceStrings.ReadString(912) + this.cpu + ResourceStrings.ReadString(955) + this.os;
        }
    }
}
