/*
 * Holds SNMP object identifier strings as compile-time constants: one class for a private
 * enterprise subtree, and one for standard MIB-II, Host Resources MIB and Printer MIB objects.
 * Names ending in Instance add index components to a base column, so they address a single row
 * instead of a whole column.
 */
namespace App.Validation
{
    /// <summary>
    /// Both identifiers sit in the private enterprise branch 1.3.6.1.4.1 and differ only in their
    /// last component.
    /// </summary>
    internal class VendorOids
    {
        internal const string VendorStatusOid = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5";
        internal const string VendorAlertOid = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9";
    }

    /// <summary>
    /// Constants under 1.3.6.1.2.1.25 are Host Resources MIB objects, those under 1.3.6.1.2.1.43
    /// are Printer MIB objects, and those under 1.3.6.1.2.1.1 are the MIB-II system group.
    /// </summary>
    internal class PrinterMibOids
    {
        internal const string DeviceDescriptionOid = "1.3.6.1.2.1.25.3.2.1.3";
        /// <summary>
        /// Adds row index 1 to column 4 of the same table whose column 3 is DeviceDescriptionOid.
        /// </summary>
        internal const string DeviceIdOid = "1.3.6.1.2.1.25.3.2.1.4.1";
        internal const string PrinterStatusOid = "1.3.6.1.2.1.25.3.5.1.2";
        /// <summary>
        /// The ConsoleDisplay constants share the prefix 1.3.6.1.2.1.43.18.1.1 and differ only in
        /// the final column number.
        /// </summary>
        internal const string ConsoleDisplayTextOid = "1.3.6.1.2.1.43.18.1.1.7";
        internal const string ConsoleDisplayLanguageOid = "1.3.6.1.2.1.43.18.1.1.8";
        internal const string ConsoleDisplayFlagsOid = "1.3.6.1.2.1.43.18.1.1.4";
        internal const string ConsoleDisplayLevelOid = "1.3.6.1.2.1.43.18.1.1.5";
        internal const string ConsoleDisplayAttributeOid = "1.3.6.1.2.1.43.18.1.1.6";
        internal const string ConsoleDisplayIndexOid = "1.3.6.1.2.1.43.18.1.1.2";
        internal const string ConsoleDisplayStateOid = "1.3.6.1.2.1.43.18.1.1.9";
        internal const string ConsoleDisplayUnitOid = "1.3.6.1.2.1.43.18.1.1.3";
        internal const string GeneralSerialNumberOid = "1.3.6.1.2.1.43.5.1.1.4";
        internal const string InputDescriptionOid = "1.3.6.1.2.1.43.12.1.1.4";
        internal const string InputDescriptionInstanceOid = "1.3.6.1.2.1.43.12.1.1.4.1";
        internal const string MarkerSuppliesOid = "1.3.6.1.2.1.43.10.2.1.4";
        /// <summary>
        /// Adds two index components, 1.1, where the other instance identifiers add a single 1.
        /// </summary>
        internal const string MarkerSuppliesInstanceOid = "1.3.6.1.2.1.43.10.2.1.4.1.1";
        /// <summary>
        /// Each pair from here down shares the table prefix 1.3.6.1.2.1.43.11.1.1, giving a column
        /// and that same column with index 1.
        /// </summary>
        internal const string MarkerLevelOid = "1.3.6.1.2.1.43.11.1.1.3";
        internal const string MarkerLevelInstanceOid = "1.3.6.1.2.1.43.11.1.1.3.1";
        internal const string MarkerCapacityOid = "1.3.6.1.2.1.43.11.1.1.6";
        internal const string MarkerCapacityInstanceOid = "1.3.6.1.2.1.43.11.1.1.6.1";
        internal const string TrayCapacityOid = "1.3.6.1.2.1.43.11.1.1.9";
        internal const string TrayCapacityInstanceOid = "1.3.6.1.2.1.43.11.1.1.9.1";
        internal const string TrayLevelOid = "1.3.6.1.2.1.43.11.1.1.8";
        internal const string TrayLevelInstanceOid = "1.3.6.1.2.1.43.11.1.1.8.1";
        internal const string TrayStatusOid = "1.3.6.1.2.1.43.11.1.1.5";
        internal const string TrayStatusInstanceOid = "1.3.6.1.2.1.43.11.1.1.5.1";
        internal const string TrayNameOid = "1.3.6.1.2.1.43.11.1.1.7";
        internal const string TrayNameInstanceOid = "1.3.6.1.2.1.43.11.1.1.7.1";
        internal const string SysContactOid = "1.3.6.1.2.1.1.4";
        /// <summary>
        /// Ends in .0, the scalar instance suffix, while SysContactOid and SysLocationOid are the
        /// bare object identifiers.
        /// </summary>
        internal const string SysDescriptionOid = "1.3.6.1.2.1.1.1.0";
        internal const string SysLocationOid = "1.3.6.1.2.1.1.6";
    }
}
