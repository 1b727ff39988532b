// Stands for SnmpSharpNet's BER (ASN.1 Basic Encoding Rules) coding: writes and reads the
// tag-length-value triplets that SNMP v1/v2c messages are made of.
using System;
using System.Collections.Generic;

namespace SnmpSharpNet
{
    internal static class Ber
    {
        public static void Tlv(List<byte> buf, byte tag, byte[] content)
        {
            buf.Add(tag);
            int len = content.Length;
            if (len < 0x80)
                buf.Add((byte)len);
            else
            {
                var n = new List<byte>();
                for (; len > 0; len >>= 8) n.Insert(0, (byte)len);
                buf.Add((byte)(0x80 | n.Count));
                buf.AddRange(n);
            }
            buf.AddRange(content);
        }

        /// <summary>Two's complement, shortest form.</summary>
        public static byte[] Signed(long v)
        {
            var b = new List<byte>(BitConverter.GetBytes(v));
            b.Reverse();
            while (b.Count > 1 && ((b[0] == 0 && (b[1] & 0x80) == 0) || (b[0] == 0xFF && (b[1] & 0x80) != 0)))
                b.RemoveAt(0);
            return b.ToArray();
        }

        /// <summary>Unsigned, with a leading zero where the top bit is set.</summary>
        public static byte[] Unsigned(ulong v)
        {
            var b = new List<byte>();
            do { b.Insert(0, (byte)v); v >>= 8; } while (v > 0);
            if ((b[0] & 0x80) != 0) b.Insert(0, 0);
            return b.ToArray();
        }

        public static long ToSigned(byte[] c)
        {
            long v = c.Length > 0 && (c[0] & 0x80) != 0 ? -1 : 0;
            foreach (byte x in c) v = (v << 8) | x;
            return v;
        }

        public static ulong ToUnsigned(byte[] c)
        {
            ulong v = 0;
            foreach (byte x in c) v = (v << 8) | x;
            return v;
        }
    }

    /// <summary>Reads BER triplets from a part of a buffer.</summary>
    internal class BerReader
    {
        private readonly byte[] data;
        private int pos;
        private readonly int end;

        public BerReader(byte[] data, int offset, int length)
        {
            this.data = data;
            pos = offset;
            end = offset + length;
        }

        public bool AtEnd { get { return pos >= end; } }

        /// <summary>Reads a tag and a length, and returns a reader over the value's bytes.</summary>
        public BerReader Next(out byte tag)
        {
            if (pos + 2 > end) throw new Exception("BER: the data ends inside a header");
            tag = data[pos++];
            int len = data[pos++];
            if ((len & 0x80) != 0)
            {
                int n = len & 0x7F;
                if (n == 0 || n > 4 || pos + n > end) throw new Exception("BER: bad length");
                len = 0;
                for (int i = 0; i < n; i++) len = (len << 8) | data[pos++];
            }
            if (len < 0 || pos + len > end) throw new Exception("BER: the data ends inside a value");
            var r = new BerReader(data, pos, len);
            pos += len;
            return r;
        }

        public BerReader Next(byte expectedTag)
        {
            byte tag;
            var r = Next(out tag);
            if (tag != expectedTag) throw new Exception(string.Format("BER: tag 0x{0:X2} where 0x{1:X2} was expected", tag, expectedTag));
            return r;
        }

        public byte[] Bytes()
        {
            var c = new byte[end - pos];
            Array.Copy(data, pos, c, 0, c.Length);
            return c;
        }

        /// <summary>Reads the next value as an SMI type.</summary>
        public AsnType Value()
        {
            byte tag;
            byte[] c = Next(out tag).Bytes();
            switch (tag)
            {
                case SnmpConstants.SMI_INTEGER: return new Integer32((int)Ber.ToSigned(c));
                case SnmpConstants.SMI_STRING: return new OctetString(c);
                case SnmpConstants.SMI_NULL: return new Null();
                case SnmpConstants.SMI_OBJECTID: return Oid.FromBer(c);
                case SnmpConstants.SMI_IPADDRESS: return new IpAddress(c);
                case SnmpConstants.SMI_COUNTER32: return new Counter32((uint)Ber.ToUnsigned(c));
                case SnmpConstants.SMI_GAUGE32: return new Gauge32((uint)Ber.ToUnsigned(c));
                case SnmpConstants.SMI_TIMETICKS: return new TimeTicks((uint)Ber.ToUnsigned(c));
                case SnmpConstants.SMI_OPAQUE: return new Opaque(c);
                case SnmpConstants.SMI_COUNTER64: return new Counter64(Ber.ToUnsigned(c));
                case SnmpConstants.SMI_NOSUCHOBJECT:
                case SnmpConstants.SMI_NOSUCHINSTANCE:
                case SnmpConstants.SMI_ENDOFMIBVIEW: return new V2Error(tag);
                default: throw new Exception(string.Format("BER: unknown value type 0x{0:X2}", tag));
            }
        }
    }
}
