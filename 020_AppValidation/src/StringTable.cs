/*
 * Decodes an embedded resource, named by the assembly's simple name written twice, into StringData
 * once in the static constructor, then serves strings from it by byte offset. Each entry is a
 * big-endian length prefix giving a byte count, followed by UTF-16 little-endian text.
 */
using System.IO;
using System.Reflection;
using System.Text;

namespace App.Validation
{
    internal class StringTable
    {
        internal static readonly byte[] StringData;

        static StringTable()
        {
            if (StringData == null)
            {
                Assembly assembly = Assembly.GetExecutingAssembly();
                Stream resourceStream = assembly.GetManifestResourceStream(assembly.GetName().Name + assembly.GetName().Name);
                StringData = PayloadDecoder.DecodeResource(resourceStream);
            }
        }

        internal static string ReadString(int offset)
        {
            int length = 0;
            // Top bit 0 means a one-byte length (0-127); top bits 10 give a 14-bit length in two
            // bytes, so 0x81 0x00 is 256; top bits 11 give a 30-bit length in four bytes.
            if ((StringData[offset] & 0x80) == 0)
            {
                length = StringData[offset];
                offset++;
            }
            else if ((StringData[offset] & 0x40) == 0)
            {
                length = (StringData[offset] & ~0x80) << 8;
                length |= StringData[offset + 1];
                offset += 2;
            }
            else
            {
                length = (StringData[offset] & ~0xC0) << 24;
                length |= StringData[offset + 1] << 16;
                length |= StringData[offset + 2] << 8;
                length |= StringData[offset + 3];
                offset += 4;
            }

            if (length < 1)
            {
                return string.Empty;
            }

            // The length counts bytes, so 6 bytes give three characters. Interning makes equal
            // entries share one string instance.
            string value = Encoding.Unicode.GetString(StringData, offset, length);
            return string.Intern(value);
        }
    }
}
