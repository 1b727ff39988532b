/*
 * Parses the fixed message header from a stream. It reads a name first, then four big-endian
 * integers, and keeps them in read-only properties. MessageFactory uses Kind to decide which
 * record class parses the rest of the message.
 */
using System;
using System.IO;

namespace App
{
    public class MessageHeader
    {
        private string identifier;
        private MessageType kind;
        private StatusCode mode;
        private int length;
        private short dataLength;
        public MessageHeader() {}

        public string Identifier { get { return identifier; } }

        public MessageType Kind { get { return kind; } }

        public StatusCode Mode { get { return mode; } }

        public Int32 Length { get { return length; } }

        public Int16 DataLength { get { return dataLength; } }

        /// <summary>
        /// Layout: a name, then big-endian type (2 bytes), mode (2), length (4) and dataLength (2),
        /// read in that order.
        /// </summary>
        public void ReadHeader(ref MemoryStream stream)
        {
            byte[] typeBytes = new byte[2];
            byte[] modeBytes = new byte[2];
            byte[] lengthBytes = new byte[4];
            byte[] dataLengthBytes = new byte[2];

            // The name comes first and its length varies, so the fixed fields are read from
            // wherever ReadName leaves the stream.
            this.identifier = DnsRecord.ReadName(ref stream);

            stream.Read(typeBytes, 0, 2);
            stream.Read(modeBytes, 0, 2);
            stream.Read(lengthBytes, 0, 4);
            stream.Read(dataLengthBytes, 0, 2);

            // BitConverter reads in host order and NetworkToHostOrder converts from big-endian. On
            // a little-endian host, for example, bytes 00 0F give 15. The enum casts accept any
            // value, even one with no named member.
            this.kind = (MessageType)System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt16(typeBytes, 0));
            this.mode = (StatusCode)System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt16(modeBytes, 0));
            this.length = System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt32(lengthBytes, 0));
            // DataLength is a signed 16-bit value, so wire values from 0x8000 to 0xFFFF come out
            // negative.
            this.dataLength = System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt16(dataLengthBytes, 0));
        }
    } 
}
