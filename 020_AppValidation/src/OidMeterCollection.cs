/*
 * Reads meter counters from one device over SNMP and stores each one in the MeterScanBase indexer
 * by MeterKey. It also registers BW_TOTAL as a derived meter that sums copier and printer prints.
 */
using System;
using DalmeBex.DCA.Common.ScanData;

namespace App.Validation
{
    public class OidMeterCollection : MeterScanBase
    {
        public OidMeterCollection(string ipAddress, bool singlePacket, OidDelegates.FindHandler findHandler, OidDelegates.ExpandHandler expandHandler, string community = "public")
            : base(ipAddress, singlePacket, findHandler, expandHandler, community)
        {
        }

        public override void InitializeDefaults()
        {
            // Clearing first drops any derived meters registered earlier, leaving only the one
            // added below.
            derivedMeters.Clear();
            base.AddDerivedMeter(MeterKey.BW_TOTAL, new MeterExpression[]
            {
                MeterExpression.Sum(base[MeterKey.BW_COPIER_PRINTS], base[MeterKey.BW_PRINTER_PRINTS])
            });
        }

        public override void ReadOidValues()
        {
            // The part count of the walked OID is the index of the first arc after it in each
            // returned OID. For a base 1.2.3, splitting 1.2.3.17.0 puts "17" at index 3, and
            // ParseMeterKey maps that to a key.
            int suffixIndex = StringTable.ReadString(9842).Split(new char[] { '.' }).Length;
            NodeSet nodes = SnmpClient.Invoke(StringTable.ReadString(9842), StringTable.ReadString(4917));
            if (nodes == null)
            {
                return;
            }

            foreach (OidNode node in nodes)
            {
                if (node != null && node.Status == OidConstants.Enum.Ok)
                {
                    MeterExpression expression = new MeterExpression(node);
                    string suffix = node.OidString.Split(new char[] { '.' })[suffixIndex];
                    MeterKey key = MeterKeyConverter.ParseMeterKey(IpAddress, suffix);
                    if (key != MeterKey.Unknown)
                    {
                        base[key] = expression;
                    }
                }
            }
        }
    }
}
