// Stands for SnmpSharpNet's Oid: an object identifier parsed from dotted text, compared arc by
// arc, and BER-coded (first two arcs as 40*a+b, each arc in base 128).
using System;
using System.Collections.Generic;
using System.Linq;

namespace SnmpSharpNet
{
    public class Oid : AsnType
    {
        private readonly uint[] arcs;

        public Oid(uint[] value) { _asnType = SnmpConstants.SMI_OBJECTID; arcs = value; }

        /// <summary>Dotted text, a leading dot allowed; "" is the empty identifier.</summary>
        public Oid(string value)
            : this((value ?? "").Trim().TrimStart('.').Split(new[] { '.' }, StringSplitOptions.RemoveEmptyEntries).Select(uint.Parse).ToArray()) { }

        public Oid Clone() { return new Oid((uint[])arcs.Clone()); }

        /// <summary>Below 0 when this one sorts first, 0 when equal, above 0 when it sorts after.</summary>
        public int Compare(Oid other)
        {
            for (int i = 0; i < Math.Min(arcs.Length, other.arcs.Length); i++)
                if (arcs[i] != other.arcs[i]) return arcs[i] < other.arcs[i] ? -1 : 1;
            return arcs.Length.CompareTo(other.arcs.Length);
        }

        /// <summary>True when other lies below this one in the tree.</summary>
        public bool IsRootOf(Oid other)
        {
            return other != null && other.arcs.Length > arcs.Length && other.arcs.Take(arcs.Length).SequenceEqual(arcs);
        }

        public static bool operator ==(Oid a, Oid b)
        {
            if (ReferenceEquals(a, b)) return true;
            if ((object)a == null || (object)b == null) return false;
            return a.Compare(b) == 0;
        }

        public static bool operator !=(Oid a, Oid b) { return !(a == b); }

        public override bool Equals(object obj) { return this == (obj as Oid); }
        public override int GetHashCode() { return ToString().GetHashCode(); }
        public override string ToString() { return string.Join(".", arcs); }

        internal override byte[] Content()
        {
            var b = new List<byte>();
            uint first = arcs.Length > 0 ? arcs[0] * 40 : 0;
            if (arcs.Length > 1) first += arcs[1];
            foreach (uint arc in new[] { first }.Concat(arcs.Skip(2)))
            {
                var part = new List<byte> { (byte)(arc & 0x7F) };
                for (uint v = arc >> 7; v > 0; v >>= 7) part.Insert(0, (byte)(0x80 | (v & 0x7F)));
                b.AddRange(part);
            }
            return b.ToArray();
        }

        internal static Oid FromBer(byte[] c)
        {
            var arcs = new List<uint>();
            uint v = 0;
            foreach (byte x in c)
            {
                v = (v << 7) | (uint)(x & 0x7F);
                if ((x & 0x80) != 0) continue;
                if (arcs.Count == 0)
                {
                    uint a = Math.Min(v / 40, 2);
                    arcs.Add(a);
                    arcs.Add(v - a * 40);
                }
                else arcs.Add(v);
                v = 0;
            }
            return new Oid(arcs.ToArray());
        }
    }
}
