namespace App.Validation
{
    public class OidConstants
    {
        /// <summary>
        /// The status of a read or an entry; Ok and Valid are one value, a good read.
        /// </summary>
        public enum Enum
        {
            Disabled,
            Valid,
            NotAvailable,
            NoSuchInstance,
            Percent,
            Ok = Valid
        }

        /// <summary>
        /// Where an entry was read from.
        /// </summary>
        public enum EntrySource
        {
            Snmp
        }
    }
}
