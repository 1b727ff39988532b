// Stands for SnmpSharpNet's Pdu, PduType, Vb and VbCollection: the request/response PDU of SNMP
// v1/v2c (and the v1 trap PDU, read only) with its variable bindings, and their BER coding.
using System;
using System.Collections.Generic;

namespace SnmpSharpNet
{
    public enum PduType : byte
    {
        Get = 0xA0,
        GetNext = 0xA1,
        Response = 0xA2,
        Set = 0xA3,
        Trap = 0xA4,
        GetBulk = 0xA5,
        Inform = 0xA6,
        V2Trap = 0xA7,
        Report = 0xA8
    }

    public class Vb
    {
        public Oid Oid { get; set; }
        public AsnType Value { get; set; }

        public Vb(Oid oid, AsnType value) { Oid = oid; Value = value ?? new Null(); }
    }

    public class VbCollection : List<Vb>
    {
        public void Add(Oid oid) { Add(new Vb(oid, null)); }
        public void Add(string oid) { Add(new Oid(oid)); }
        public void Add(Oid oid, AsnType value) { Add(new Vb(oid, value)); }
    }

    public class Pdu
    {
        /// <summary>What a GetBulk asks for in one go.</summary>
        private const int MaxRepetitions = 10;

        public PduType Type { get; set; }
        public int RequestId { get; set; }
        public int ErrorStatus { get; set; }
        public int ErrorIndex { get; set; }
        public VbCollection VbList { get; } = new VbCollection();

        public int VbCount { get { return VbList.Count; } }

        public Pdu() : this(PduType.Get) { }
        public Pdu(PduType type) { Type = type; }

        internal void Encode(List<byte> buf)
        {
            var c = new List<byte>();
            new Integer32(RequestId).Encode(c);
            new Integer32(Type == PduType.GetBulk ? 0 : ErrorStatus).Encode(c);
            new Integer32(Type == PduType.GetBulk ? MaxRepetitions : ErrorIndex).Encode(c);
            var list = new List<byte>();
            foreach (Vb vb in VbList)
            {
                var one = new List<byte>();
                vb.Oid.Encode(one);
                vb.Value.Encode(one);
                Ber.Tlv(list, 0x30, one.ToArray());
            }
            Ber.Tlv(c, 0x30, list.ToArray());
            Ber.Tlv(buf, (byte)Type, c.ToArray());
        }

        internal static Pdu Decode(BerReader message)
        {
            byte tag;
            BerReader r = message.Next(out tag);
            if (!Enum.IsDefined(typeof(PduType), tag)) throw new Exception(string.Format("BER: 0x{0:X2} is no PDU type", tag));
            var pdu = new Pdu((PduType)tag);
            if (pdu.Type == PduType.Trap)
            {
                // enterprise, agent-addr, generic-trap, specific-trap, time-stamp: only the variables are kept
                for (int i = 0; i < 5; i++) r.Value();
            }
            else
            {
                pdu.RequestId = ((Integer32)r.Value()).Value;
                pdu.ErrorStatus = ((Integer32)r.Value()).Value;
                pdu.ErrorIndex = ((Integer32)r.Value()).Value;
            }
            BerReader list = r.Next(0x30);
            while (!list.AtEnd)
            {
                BerReader vb = list.Next(0x30);
                var oid = vb.Value() as Oid;
                if (oid == null) throw new Exception("BER: a variable binding without an OID");
                pdu.VbList.Add(oid, vb.Value());
            }
            return pdu;
        }
    }
}
