/*
 * Message body made of two consecutive names, read with DnsRecord.ReadName and joined into the
 * display text.
 */
using System.IO;

namespace App
{
    public sealed class NamedValueMessage : DnsRecord
    {
        private string name; 
        private string value; 
        internal NamedValueMessage(MessageHeader r) : base(r) { }

        public string Name { get { return this.name; } }
        public string Value { get { return this.value; } }

        public override void ReadFrom(ref MemoryStream stream)
        {
            name = DnsRecord.ReadName(ref stream);
            value = DnsRecord.ReadName(ref stream);
            // The inherited text field is built from both names with a resource-string separator
            // between them.
            text = name + ResourceStrings.ReadString(1058) + value;
        }
    }
}
