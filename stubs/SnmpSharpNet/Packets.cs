// Stands for SnmpSharpNet's SnmpVersion, SnmpPacket, SnmpV1Packet, SnmpV2Packet and
// SnmpV1TrapPacket: the SNMP message SEQUENCE { version, community, PDU }, BER-coded.
using System;
using System.Collections.Generic;

namespace SnmpSharpNet
{
    public enum SnmpVersion
    {
        Ver1 = 0,
        Ver2 = 1,
        Ver3 = 3
    }

    public abstract class SnmpPacket
    {
        private readonly SnmpVersion version;

        protected SnmpPacket(SnmpVersion version) { this.version = version; }

        public SnmpVersion Version { get { return version; } }
        public OctetString Community { get; set; } = new OctetString("");
        public virtual Pdu Pdu { get; set; } = new Pdu();

        /// <summary>
        /// The version field of a received message; -1, a version no packet class takes, for a
        /// datagram that isn't an SNMP message (as the library answers it, without an exception).
        /// </summary>
        public static SnmpVersion GetProtocolVersion(byte[] buffer, int length)
        {
            try
            {
                var version = new BerReader(buffer, 0, length).Next(0x30).Value() as Integer32;
                if (version != null) return (SnmpVersion)version.Value;
            }
            catch (Exception)
            {
            }
            return (SnmpVersion)(-1);
        }

        internal byte[] Encode()
        {
            var c = new List<byte>();
            new Integer32((int)version).Encode(c);
            Community.Encode(c);
            Pdu.Encode(c);
            var buf = new List<byte>();
            Ber.Tlv(buf, 0x30, c.ToArray());
            return buf.ToArray();
        }

        /// <summary>Decodes a received message into this packet.</summary>
        public virtual void SetBuffer(byte[] buffer, int length)
        {
            BerReader r = new BerReader(buffer, 0, length).Next(0x30);
            var v = (SnmpVersion)((Integer32)r.Value()).Value;
            if (v != version) throw new Exception("SNMP: a " + v + " message where " + version + " was expected");
            Community = (OctetString)r.Value();
            Pdu = Pdu.Decode(r);
        }
    }

    public class SnmpV1Packet : SnmpPacket
    {
        public SnmpV1Packet() : base(SnmpVersion.Ver1) { }
    }

    public class SnmpV2Packet : SnmpPacket
    {
        public SnmpV2Packet() : base(SnmpVersion.Ver2) { }
    }

    public class SnmpV1TrapPacket : SnmpPacket
    {
        public SnmpV1TrapPacket() : base(SnmpVersion.Ver1) { }

        public override void SetBuffer(byte[] buffer, int length)
        {
            base.SetBuffer(buffer, length);
            if (Pdu.Type != PduType.Trap) throw new Exception("SNMP: the message holds no v1 trap");
        }
    }
}
