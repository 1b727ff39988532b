using System.IO;

namespace App
{
    public sealed class BytesRecord : DnsRecord
    {
        private string value;

        /// <summary>
        /// Initializes a new instance of the <see cref="BytesRecord"/> class.
        /// </summary>
        /// <param name="header">The header.</param>
        internal BytesRecord(MessageHeader header) : base(header) { }

        public override void ReadFrom(ref MemoryStream stream)
        {
            // Sixteen bytes, a separator after every two
            string[] parts = new string[23];
            for (int i = 0; i < parts.Length; i++)
            {
                if (i % 3 == 2)
                {
                    parts[i] = ResourceStrings.ReadString(461);
                }
                else
                {
                    parts[i] = stream.ReadByte().ToString(ResourceStrings.ReadString(456));
                }
            }
            value = string.Concat(parts);
            text = ResourceStrings.ReadString(464) + value;
        }
    }
}
