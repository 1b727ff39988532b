/*
 * Turns a pair of OIDs and four raw bytes into a key and float value. Both OIDs are checked
 * against one shared pattern, and the data length must be exactly four; each failure is logged and
 * returns false. A second pattern, built from the profile OID, is then matched against the stat
 * OID. That match must capture exactly two groups, naming a DataSource and a Category, which are
 * joined into an uppercase key.
 */
using System;
using System.Text.RegularExpressions;
using System.Collections.Generic;

namespace App.Validation
{
    internal class ColorCodeParser
    {
        public ColorCodeParser()
        {
        }

        private static readonly DiagnosticLog Log = new DiagnosticLog(StringTable.ReadString(15204), StringTable.ReadString(13506));

        internal static bool TryParseColorCode(string profileOid, string statOid, byte[] profileData, out KeyValuePair<string, float> result)
        {
            // On any false return the caller gets the default pair: a null key and 0.
            result = new KeyValuePair<string, float>();

            // Both OIDs must match the same pattern (string 14777); null is logged as an empty
            // string.
            if (TextHelpers.c550d3109cb281f907e960434e6d7b51a(profileOid) || Regex.Match(profileOid, StringTable.ReadString(14777)).Success == false)
            {
                Log.c8463df0a09b977b47b415e8bf98547a8(StringTable.ReadString(14808), new object[] { profileOid ?? "" });
                return false;
            }

            if (TextHelpers.c550d3109cb281f907e960434e6d7b51a(statOid) || Regex.Match(statOid, StringTable.ReadString(14777)).Success == false)
            {
                Log.c8463df0a09b977b47b415e8bf98547a8(StringTable.ReadString(14861), new object[] { statOid ?? "" });
                return false;
            }

            if (profileData == null || profileData.Length != 4)
            {
                Log.c8463df0a09b977b47b415e8bf98547a8(StringTable.ReadString(14904), new object[] { statOid });
                return false;
            }

            // The profile OID is embedded in the pattern after a substitution, so the stat OID is
            // matched relative to its profile.
            string pattern = StringTable.ReadString(15013) + profileOid.Replace(StringTable.ReadString(15016), StringTable.ReadString(15019)) + StringTable.ReadString(15024);
            MatchCollection matches = Regex.Matches(statOid, pattern);

            // Exactly one match is required, with three groups: the whole match plus two captures.
            // This path returns false without logging.
            if (matches.Count != 1 || matches[0].Groups.Count != 3)
            {
                return false;
            }

            try
            {
                // Enum.Parse accepts names or numeric strings. Groups "2" and "1" give Color and
                // Print, so the key is "PRINT" + "COLOR" = "PRINTCOLOR". An unrecognised name
                // throws and is caught below.
                var categoryType = System.Enum.Parse(typeof( Category ), matches[0].Groups[1].Value);
                string key = System.Enum.Parse(typeof( DataSource ), matches[0].Groups[2].Value).ToString().ToUpper() + categoryType.ToString().ToUpper();
                // The bytes are read as big-endian. On little-endian hosts the caller's array is
                // reversed in place, so 3F 80 00 00 yields 1.0f.
                if( System.BitConverter.IsLittleEndian == true )
                {
                    Array.Reverse(profileData);
                }

                float value = System.BitConverter.ToSingle(profileData, 0);
                result = new KeyValuePair<string, float>(key, value);
                return true;
            }
            catch (Exception exc)
            {
                // Parse failures are logged with the stat OID and the stack trace, then fall
                // through to return false.
                Log.cae53ee2ee975c5965d809571d3dbc950(StringTable.ReadString(15089), new object[] { statOid, exc.StackTrace });
            }

            return false;
        }

        internal enum Category
        {
            Mono = 1, Color = 2, CompositeBlack = 3,
            GeneralOfficeAccent = 4, GeneralOfficeColor = 5,
            ProfessionalAccent = 6, ProfesionalColor = 7,
            PresentationAccent = 8, PresentationColor = 9,
            MaxDpiAccent = 10, MaxDpiColor = 11
        }

        internal enum DataSource
        {
            Print = 1, Copy = 2, Fax = 3
        }
    }
}
