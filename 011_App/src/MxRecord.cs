using System;
using System.IO;
using System.Net;

namespace App
{
    public sealed class MxRecord : DnsRecord
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MxRecord"/> class.
        /// </summary>
        /// <param name="header">The header.</param>
        internal MxRecord(MessageHeader header) : base(header) { }

        /// <summary>
        /// Reads the record data from the given <see cref="MemoryStream" />.
        /// </summary>
        /// <param name="stream">The record data stream.</param>
        public override void ReadFrom(ref MemoryStream stream)
        {
            // Read the 16 bit priority field
            byte[] rdata = new byte[2];
            stream.Read(rdata, 0, 2);
            Priority = (ushort)IPAddress.NetworkToHostOrder((short)BitConverter.ToUInt16(rdata, 0));

            // Read the host domain name
            Host = ReadName(ref stream);

            Weight = IPAddress.NetworkToHostOrder(BitConverter.ToInt16(rdata, 0));

            text = ResourceStrings.ReadString(498) + Host + ResourceStrings.ReadString(511) + Priority + ResourceStrings.ReadString(528) + Weight;
        }

        /// <summary>
        /// Gets the priority.
        /// </summary>
        /// <value>The priority.</value>
        public ushort Priority { get; private set; }

        /// <summary>
        /// Gets the host.
        /// </summary>
        /// <value>The host.</value>
        public string Host { get; private set; }

        /// <summary>
        /// Gets the weight.
        /// </summary>
        /// <value>The weight.</value>
        public short Weight { get; private set; }
    }
}
