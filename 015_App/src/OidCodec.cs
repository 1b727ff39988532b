using System;

namespace App
{
    /// <summary>
    /// Turns OID text into its sub-identifiers and back, so "1.3.6.1.2.1.1.1.0" and
    /// " .1.3.6.1.2.1.1.1.0" give the same text.
    /// </summary>
    public static class OidCodec
    {
        /// <summary>
        /// Throws FormatException on an arc that is not an unsigned number.
        /// </summary>
        public static uint[] OidStringToByteArray(string oidString)
        {
            string[] parts = oidString.Trim().Trim('.').Split('.');
            uint[] subOids = new uint[parts.Length];
            for (int i = 0; i < parts.Length; i++)
            {
                subOids[i] = uint.Parse(parts[i].Trim());
            }
            return subOids;
        }

        public static string SubOidArrayToByteString(uint[] subOidArray)
        {
            return string.Join(".", Array.ConvertAll(subOidArray, subOid => subOid.ToString()));
        }
    }
}
