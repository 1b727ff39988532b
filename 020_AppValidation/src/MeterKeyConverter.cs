/*
 * Maps between MeterKey values and two other forms: a display name from the string table, and the
 * numeric index that ends a meter OID. ParseMeterKey knows seventeen indexes. GetMeterName names
 * those same seventeen keys plus BW_TOTAL, which has no index because OidMeterCollection derives
 * it, so every key ParseMeterKey can return has a name.
 */
using DalmeBex.DCA.Common.ScanData;


namespace App.Validation
{
    public class MeterKeyConverter
    {
        /// <summary>
        /// Keys with no case here, MeterKey.Unknown among them, get an empty string rather than
        /// null.
        /// </summary>
        public static string GetMeterName(MeterKey key) {
            switch (key)
            {
                case MeterKey.BW_COPIER_PRINTS:
                    return StringTable.ReadString(659);
                case MeterKey.WrittenTo:
                    return StringTable.ReadString(9503);
                case MeterKey.NetworkSent:
                    return StringTable.ReadString(9548);
                case MeterKey.BW_FILE_PRINTS:
                    return StringTable.ReadString(9607);
                case MeterKey.BW_PRINTER_PRINTS:
                    return StringTable.ReadString(819);
                case MeterKey.BW_TOTAL:
                    return StringTable.ReadString(852);
                case MeterKey.COLOUR_LARGE_COPY:
                    return StringTable.ReadString(1285);
                case MeterKey.BW_LARGE_COPY:
                    return StringTable.ReadString(1457);
                case MeterKey.LGE_BW_COPIER_IMPRESSIONS:
                    return StringTable.ReadString(1488);
                case MeterKey.LGE_TotalImpressions:
                    return StringTable.ReadString(1529);
                case MeterKey.LGE_TotalOthers:
                    return StringTable.ReadString(9650);
                case MeterKey.LGE_BW_OTHERS:
                    return StringTable.ReadString(1684);
                case MeterKey.BW_OTHERS:
                    return StringTable.ReadString(1811);
                case MeterKey.NetworkLarge:
                    return StringTable.ReadString(9701);
                case MeterKey.NetworkDisk_Spool:
                    return StringTable.ReadString(9744);
                case MeterKey.NetworkBackup:
                    return StringTable.ReadString(9801);
                case MeterKey.BW_TotalImpressions:
                    return StringTable.ReadString(1844);
                case MeterKey.COLOUR_TotalImpressions:
                    return StringTable.ReadString(1875);
                default:
                    return "";
            }
        }

        /// <summary>
        /// className is only checked with ContentChecker.IsValidText and plays no part in choosing
        /// the key; OidMeterCollection passes its IP address here.
        /// </summary>
        public static MeterKey ParseMeterKey(string className, string enumValue) {
            if (!ContentChecker.IsValidText(className)) return MeterKey.Unknown;

            int enumInt;
            // int.TryParse with default styles accepts surrounding whitespace and a sign, so " 20"
            // and "+20" both give BW_TotalImpressions. Null, "", "abc" or an overflowing number
            // give Unknown.
            if (!int.TryParse(enumValue, out enumInt)) return MeterKey.Unknown;

            // The indexes are sparse: 2, 15 or 61, for example, fall to the default and give
            // Unknown, which OidMeterCollection uses to skip the value.
            switch (enumInt)
            {
                case 1:
                    return MeterKey.BW_LARGE_COPY;
                case 6:
                    return MeterKey.COLOUR_LARGE_COPY;
                case 8:
                    return MeterKey.COLOUR_TotalImpressions;
                case 13:
                    return MeterKey.LGE_TotalImpressions;
                case 14:
                    return MeterKey.LGE_TotalOthers;
                case 17:
                    return MeterKey.BW_COPIER_PRINTS;
                case 18:
                    return MeterKey.BW_PRINTER_PRINTS;
                case 19:
                    return MeterKey.BW_OTHERS;
                case 20:
                    return MeterKey.BW_TotalImpressions;
                case 21:
                    return MeterKey.LGE_BW_COPIER_IMPRESSIONS;
                case 22:
                    return MeterKey.LGE_BW_OTHERS;
                case 60:
                    return MeterKey.WrittenTo;
                case 62:
                    return MeterKey.NetworkSent;
                case 63:
                    return MeterKey.BW_FILE_PRINTS;
                case 64:
                    return MeterKey.NetworkLarge;
                case 66:
                    return MeterKey.NetworkDisk_Spool;
                case 67:
                    return MeterKey.NetworkBackup;
                default:
                    return MeterKey.Unknown;
            }
        }
    }
}
