/*
 * Holds SNMP object identifiers as string constants, all under the private-enterprise prefix
 * 1.3.6.1.4.1, in regions for model names, toner and meters. Every member is const, so the values
 * are compiled into the code that reads them, and an instance made through the empty constructor
 * carries no state. Each name encodes the enterprise number and the arcs after a fixed stem, with
 * x standing for a dot.
 */
namespace App.Validation
{
    internal class OidCatalog2
    {
        #region Model Name OIDs
        internal const string Oid2385Node3x4x4x63 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.63";
        internal const string Oid2385Node3x4x4x61 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.61";
        internal const string Oid2385Node3x4x4x80 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.80";
        internal const string Oid2385Node3x4x4x60 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.60";
        internal const string Oid2385Node3x4x4x64 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.64";
        internal const string Oid2385Node3x6x4x70 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.70";
        internal const string Oid2385Node3x5x4x60 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.60";
        internal const string Oid2385Node3x5x4x63 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.63";
        internal const string Oid2385Node3x5x4x61 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.61";
        internal const string Oid2385Node3x5x4x64 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.64";
        internal const string Oid2385Node3x1x4x75 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.1.4.75";
        #endregion

        #region Toner OIDs
        /// <summary>
        /// The seven toner entries share the stem 367.3.2.1.2.19.5.1.9 and differ only in the last
        /// arc, which is 1, 2, 3, 5, 6, 9 or 11. For these the name keeps every arc after the
        /// enterprise number.
        /// </summary>
        internal const string Oid367Node3x2x1x2x19x5x1x9x9 = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.9";
        internal const string Oid367Node3x2x1x2x19x5x1x9x11 = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.11";
        internal const string Oid367Node3x2x1x2x19x5x1x9x2 = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.2";
        internal const string Oid367Node3x2x1x2x19x5x1x9x3 = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.3";
        internal const string Oid367Node3x2x1x2x19x5x1x9x5 = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.5";
        internal const string Oid367Node3x2x1x2x19x5x1x9x6 = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.6";
        internal const string Oid367Node3x2x1x2x19x5x1x9x1 = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.1";
        #endregion

        #region Meter OIDs
        /// <summary>
        /// Most meter entries under enterprise 2385 come in sets of four leaves, 50, 51, 53 and 54,
        /// for second arcs 5, 6, 7, 8, 10, 11, 12, 14 and 16. Arcs 9 and 15 have only 51 and 53,
        /// and single leaves 13.4.61, 7.4.60, 1.4.60, 1.4.61 and 1.4.63 stand outside the pattern.
        /// </summary>
        internal const string Oid2385Node3x13x4x61 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.13.4.61";
        internal const string Oid2385Node3x7x4x60 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.60";
        /// <summary>
        /// Only this entry and the last one in the region use enterprise 2001; their names keep
        /// every arc after the enterprise number, including the trailing 0.
        /// </summary>
        internal const string Oid2001Node1x1x1x1x1x3530x0 = "1.3.6.1.4.1.2001.1.1.1.1.1.3530.0";
        /// <summary>
        /// These two stop at branch 4 and branch 3 with no leaf arcs, so they name whole subtrees
        /// rather than single values. Every other 2385 constant here lies under branch 3.
        /// </summary>
        internal const string Oid2385Node4 = "1.3.6.1.4.1.2385.1.1.19.2.1.4";
        internal const string Oid2385Node3 = "1.3.6.1.4.1.2385.1.1.19.2.1.3";
        internal const string Oid2385Node3x1x4x63 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.1.4.63";
        internal const string Oid2385Node3x1x4x61 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.1.4.61";
        internal const string Oid2385Node3x1x4x60 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.1.4.60";
        internal const string Oid2385Node3x15x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.15.4.53";
        internal const string Oid2385Node3x9x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.9.4.53";
        internal const string Oid2385Node3x6x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.50";
        internal const string Oid2385Node3x12x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.12.4.50";
        internal const string Oid2385Node3x12x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.12.4.53";
        internal const string Oid2385Node3x12x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.12.4.51";
        internal const string Oid2385Node3x12x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.12.4.54";
        internal const string Oid2385Node3x7x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.50";
        internal const string Oid2385Node3x7x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.53";
        internal const string Oid2385Node3x7x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.51";
        internal const string Oid2385Node3x7x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.54";
        internal const string Oid2385Node3x11x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.11.4.50";
        internal const string Oid2385Node3x11x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.11.4.53";
        internal const string Oid2385Node3x11x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.11.4.51";
        internal const string Oid2385Node3x11x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.11.4.54";
        internal const string Oid2385Node3x10x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.10.4.50";
        internal const string Oid2385Node3x10x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.10.4.53";
        internal const string Oid2385Node3x10x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.10.4.51";
        internal const string Oid2385Node3x10x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.10.4.54";
        internal const string Oid2385Node3x16x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.16.4.50";
        internal const string Oid2385Node3x16x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.16.4.53";
        internal const string Oid2385Node3x16x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.16.4.51";
        internal const string Oid2385Node3x16x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.16.4.54";
        internal const string Oid2385Node3x14x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.14.4.50";
        internal const string Oid2385Node3x14x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.14.4.53";
        internal const string Oid2385Node3x14x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.14.4.51";
        internal const string Oid2385Node3x14x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.14.4.54";
        internal const string Oid2385Node3x6x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.53";
        internal const string Oid2385Node3x6x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.51";
        internal const string Oid2385Node3x6x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.54";
        internal const string Oid2385Node3x8x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.8.4.50";
        internal const string Oid2385Node3x5x4x50 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.50";
        internal const string Oid2385Node3x5x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.53";
        internal const string Oid2385Node3x5x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.51";
        internal const string Oid2385Node3x5x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.54";
        internal const string Oid2385Node3x8x4x53 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.8.4.53";
        internal const string Oid2385Node3x8x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.8.4.51";
        internal const string Oid2385Node3x8x4x54 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.8.4.54";
        internal const string Oid2385Node3x15x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.15.4.51";
        internal const string Oid2385Node3x9x4x51 = "1.3.6.1.4.1.2385.1.1.19.2.1.3.9.4.51";
        internal const string Oid2001Node1x1x1x1x11x1x10x45x0 = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.45.0";
        #endregion

        /// <summary>
        /// Has no body; since every member is a constant, an instance adds nothing.
        /// </summary>
        public OidCatalog2()
        {
        }
    }
}
