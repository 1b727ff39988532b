/*
 * Three SNMP OID constants under one enterprise subtree, differing only in one table column.
 */
namespace App.Validation
{
    internal class PrinterOidConstants
    {
        internal const string ColorModeOid = "1.3.6.1.4.1.1248.1.2.2.28.1.1.2.1";
        internal const string MonoModeOid = "1.3.6.1.4.1.1248.1.2.2.28.1.1.5.1";
        internal const string PaperSizeOid = "1.3.6.1.4.1.1248.1.2.2.28.1.1.9.1";
    }
}
