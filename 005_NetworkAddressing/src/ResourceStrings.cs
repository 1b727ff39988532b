/*
 * Loads one embedded resource in the static constructor and decodes it through StreamDecoder into
 * a byte blob. ReadString then serves strings from that blob by byte offset. Each entry is a
 * length prefix followed by UTF-16 bytes.
 */
using System.IO;
using System.Reflection;
using System.Text;

namespace NetworkAddressing
{
    internal class ResourceStrings
    {
        internal static readonly byte[] stringBlob;

        static ResourceStrings()
        {
            if (stringBlob == null)
            {
                Assembly asm = Assembly.GetExecutingAssembly();
                // The resource name is the assembly name concatenated with itself.
                Stream strmPtr = asm.GetManifestResourceStream(asm.GetName().Name + asm.GetName().Name);
                stringBlob = StreamDecoder.DecodeStream(strmPtr);
            }
        }

        internal static string ReadString(int off)
        {
            int len = 0;
            // If the high bit is clear, the length is one byte (0–127). Prefix bits 10 give a
            // 14-bit length over two bytes; for example 0x81 0x02 gives 0x0102, which is 258. Bits
            // 11 give a 30-bit length over four bytes. The length counts bytes, not characters.
            if ((stringBlob[off] & 0x80) == 0)
                len = stringBlob[off++];
            else if ((stringBlob[off] & 0x40) == 0)
            {
                len = ((stringBlob[off++] & ~0x80) << 8);
                len |= stringBlob[off++];
            }
            else
            {
                len = ((stringBlob[off++] & ~0xC0) << 24);
                len |= stringBlob[off++] << 16;
                len |= stringBlob[off++] << 8;
                len |= stringBlob[off++];
            }

            if (len < 1)
                return string.Empty;

            string val = Encoding.Unicode.GetString(stringBlob, off, len);
            // Interning makes repeated reads of the same entry share one string instance.
            return string.Intern(val);
        }
    }
}
