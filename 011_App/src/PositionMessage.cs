/*
 * Parses a fixed-size position body and builds its display text. The body is four single bytes
 * followed by three big-endian 32-bit words: latitude, longitude and altitude. The first byte is
 * printed as a plain integer. The next three bytes are decoded by get_coord_part as a mantissa and
 * a power of ten. The two coordinates go through FormatCoordinate, which splits an offset value
 * into degrees, minutes, seconds and a remainder with a direction letter.
 */
using System;
using System.Linq;
using System.Text;
using System.IO;

namespace App
{
    public sealed class PositionMessage : DnsRecord
    {
        /// <summary>
        /// FormatCoordinate takes index 0 for values at or above 2^31 and index 1 below it, so the
        /// order of the letters in these arrays sets the hemisphere.
        /// </summary>
        private static char[] _lat = new char[] { 'N', 'S' };
        private static char[] _lon = new char[] { 'E', 'W' };

        internal PositionMessage(MessageHeader r) : base(r) { }

        private byte latDeg;
        private byte latMin;
        private byte latSec;
        private byte latSecFrac;
        private uint lat;

        private uint lon;
        private byte lonDeg;
        private byte lonMin;
        private byte lonSec;
        private byte lonSecFrac;

        private uint alt;
        public byte Kind { get { return this.latDeg; } }
        public byte Day { get { return this.latMin; } }
        public byte Month { get { return this.latSec; } }
        public byte Year { get { return this.latSecFrac; } }
        public uint Latitude { get { return this.lat; } }

        public uint Longitude { get { return this.lon; } }

        public uint Altitude { get { return this.alt; } }

        public override void ReadFrom(ref MemoryStream stream)
        {
            byte[] latA = new byte[4];
            byte[] lonA = new byte[4];
            byte[] altA = new byte[4];

            // If the stream has ended, ReadByte returns -1, and the byte cast turns that into 255.
            this.latDeg = (byte)stream.ReadByte();
            this.latMin = (byte)stream.ReadByte();
            this.latSec = (byte)stream.ReadByte();
            this.latSecFrac = (byte)stream.ReadByte();
            stream.Read(latA, 0, latA.Length);
            // The signed read is reinterpreted as unsigned, so words with the high bit set stay
            // above 2^31, as FormatCoordinate expects.
            this.lat = (uint)System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt32(latA, 0));

            stream.Read(lonA, 0, lonA.Length);
            this.lon = (uint)System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt32(lonA, 0));

            stream.Read(altA, 0, altA.Length);
            this.alt = (uint)System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt32(altA, 0));

            StringBuilder builder = new StringBuilder();
            builder.Append(ResourceStrings.ReadString(680));
            builder.Append((int)this.latDeg);
            builder.Append(ResourceStrings.ReadString(699));
            builder.Append(ResourceStrings.ReadString(704));
            builder.Append(this.get_coord_part(this.latMin));
            builder.Append(ResourceStrings.ReadString(717));
            builder.Append(ResourceStrings.ReadString(726));
            builder.Append(this.get_coord_part(this.latSec));
            builder.Append(ResourceStrings.ReadString(717));
            builder.Append(ResourceStrings.ReadString(771));
            builder.Append(this.get_coord_part(this.latSecFrac));
            builder.Append(ResourceStrings.ReadString(717));
            builder.Append(ResourceStrings.ReadString(812));
            builder.Append(this.FormatCoordinate(this.lat, PositionMessage._lat));
            builder.Append(ResourceStrings.ReadString(699));
            builder.Append(ResourceStrings.ReadString(833));
            builder.Append(this.FormatCoordinate(this.lon, PositionMessage._lon));
            builder.Append(ResourceStrings.ReadString(699));
            builder.Append(ResourceStrings.ReadString(856));
            // Converting to double before subtracting 10000000 keeps values below it negative,
            // e.g. alt 10012345 gives 123.45.
            builder.Append(((double)this.alt - 10000000) / 100);
            builder.Append(ResourceStrings.ReadString(717));

            this.text = builder.ToString();
        }

        /// <summary>
        /// Example: num = 2^31 + 3723004 gives 3723004 with directions[0]. Then 3723004 % 1000 = 4,
        /// 3723 % 60 = 3, 62 % 60 = 2, and 62 / 60 = 1, which yields 1, 2, 3 and 4 between the
        /// resource separators.
        /// </summary>
        private string FormatCoordinate(uint num, char[] directions)
        {
            // calculate out "west" and "north" and everything
            char dir;

            // Values below 2^31 are folded into their distance below it and take the second
            // letter. A value of exactly 2^31 takes the else branch, giving zero with the first
            // letter.
            if (num < (1u << 31))
            {
                num = (1u << 31) - num;
                dir = directions[1];
            }
            else
            {
                num = num - (1u << 31);
                dir = directions[0];
            }

            UInt32 msec = num % 1000;
            num = num / 1000;

            UInt32 sec = num % 60;
            num = num / 60;

            UInt32 min = num % 60;
            UInt32 deg = num / 60;

            return deg + ResourceStrings.ReadString(877) + min + ResourceStrings.ReadString(890) + sec + ResourceStrings.ReadString(58) + msec + ResourceStrings.ReadString(901) + dir;
        }

        /// <summary>
        /// The high nibble is a single-digit mantissa and the low nibble is a power of ten, with
        /// the result divided by 100. Example: 0x12 gives 1 * 10^2 / 100 = 1.0, and 0x35 gives 3 *
        /// 10^5 / 100 = 3000.
        /// </summary>
        private double get_coord_part(byte b)
        {
            double ret;
            int fracdigits;

            ret = (b & 0xF0) >> 4;

            fracdigits = b & 0x0F;

            // The exponent is at most 15 and only counts down toward zero, so the loop always
            // ends.
            while (fracdigits != 0)
            {
                ret *= 10.0;
                fracdigits--;
            }

            return ret / 100.0;
        }
    }
}
