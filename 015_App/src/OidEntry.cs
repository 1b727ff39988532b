namespace App
{
    /// <summary>
    /// An SNMP object identifier with its value and status.
    /// </summary>
    public class OidEntry
    {
        /// <summary>
        /// The object identifier as a string.
        /// </summary>
        public string OidString { get; private set; }

        public OidEntry(string oidString)
        {
            // Parsing and re-encoding normalises the OID text, so differently written forms of the
            // same OID give one OidString.
            uint[] subOidArray = OidCodec.OidStringToByteArray(oidString);
            OidString = OidCodec.SubOidArrayToByteString(subOidArray);
        }

        /// <summary>
        /// Value in its octet string form, as hex bytes.
        /// </summary>
        public string HexValue
        {
            get
            {
                string s = string.Empty;
                if (RawValue != null)
                {
                    // BitConverter gives "0A-1B"; dashes become spaces, so the result is "0A 1B".
                    // Null gives an empty string.
                    s = System.BitConverter.ToString(RawValue).Replace("-", " ");
                }
                return s;
            }
        }

        public string Name;
        public string Description;
        /// <summary>
        /// Value in its octet string form.
        /// </summary>
        public byte[] RawValue;
        public Common2.Enum Status;
    }
}
