/*
 * Reads a device's page and function counters, then derives totals from them. LoadMeterValues
 * fills the base meter slots and CustomMeters, either from a pair of node sets fetched with
 * SnmpClient or, when the first set is empty, from one LoadMeter or LoadMeterSum call per meter,
 * using strings from StringTable. ComputeCalculatedMeters then combines those slots into total,
 * black, colour, fax, scan and duplex expressions. It reads the slots LoadMeterValues fills, so it
 * should run after it. CreateNotAvailable supplies the placeholder used for unreadable or
 * colour-less meters.
 */
using DalmeBex.DCA.Common.ScanData;

namespace App.Validation
{
    /// <summary>
    /// Specialises MeterScanBase by overriding meter loading and meter derivation, and adds one
    /// private helper.
    /// </summary>
    public class MeterScanner : MeterScanBase
    {
        /// <summary>
        /// Passes every argument unchanged to MeterScanBase; when no community is given, the string
        /// "public" is passed.
        /// </summary>
        public MeterScanner(string plugInName, bool isSecure, OidDelegates.FindHandler findHandler, OidDelegates.ExpandHandler expandHandler, string community = "public")
            : base(plugInName, isSecure, findHandler, expandHandler, community)
        {
        }

        /// <summary>
        /// Builds each derived meter in dependency order: every local captures a CalculateMeter
        /// result that a later expression reuses, so moving a block above the one that produces its
        /// input would leave that input unset.
        /// </summary>
        public override void ComputeCalculatedMeters()
        {
            // Empties CalculatedMeters first, so nothing from an earlier run is left alongside
            // this run's results.
            CalculatedMeters.Clear();

            // Black copies are the sum of three meters; for example, readings of 100, 20 and 5
            // give a candidate of 125, which copiesTotal and black both reuse.
            MeterExpression copiesBlack = CalculateMeter(MeterKey.CopiesBlackTotal, new[]
            {
                MeterExpression.Add(MeterExpression.Add(base[MeterKey.CopiesBlack], base[MeterKey.CopiesSingleColor]), base[MeterKey.CopiesBlackLarge])
            });
            // The result feeds printsAndLists and, on colour devices, the PrintsFullColor
            // candidate.
            MeterExpression printsTotal = CalculateMeter(MeterKey.PrintsTotal, new[]
            {
                MeterExpression.Add(MeterExpression.Add(base[MeterKey.PrintsFullColor], base[MeterKey.PrintsBlack]), base[MeterKey.PrintsBlackLarge])
            });
            // Adds both list meters to the printsTotal result rather than to the raw prints
            // meters.
            MeterExpression printsAndLists = CalculateMeter(MeterKey.PrintsAndListsTotal, new[]
            {
                MeterExpression.Add(MeterExpression.Add(base[MeterKey.ListColor], base[MeterKey.ListBlack]), printsTotal)
            });
            // Adds full-colour copies to the copiesBlack result computed above.
            MeterExpression copiesTotal = CalculateMeter(MeterKey.CopiesTotal, new[]
            {
                MeterExpression.Add(base[MeterKey.CopiesFullColor], copiesBlack)
            });
            // The only candidate is the raw large full-colour meter, so the call yields its own
            // key's expression for use in total and ColorCount.
            MeterExpression largeColor = CalculateMeter(MeterKey.PrintsFullColorLargeTotal, new[]
            {
                base[MeterKey.PrintsFullColorLarge]
            });
            // This sum is never passed to CalculateMeter; it is only an addend of total.
            MeterExpression other = MeterExpression.Add(base[MeterKey.OtherColor], base[MeterKey.OtherBlack]);

            // Monochrome devices report no colour meters
            MeterExpression printsColor = CalculateMeter(MeterKey.PrintsFullColor, new[]
            {
                IsMonochrome ? CreateNotAvailable() : printsTotal
            });
            // As with PrintsFullColor, a monochrome device gets the not-available placeholder, and
            // otherwise the combined prints-and-lists expression is passed.
            MeterExpression listColor = CalculateMeter(MeterKey.ListColor, new[]
            {
                IsMonochrome ? CreateNotAvailable() : printsAndLists
            });
            MeterExpression copiesColor = CalculateMeter(MeterKey.CopiesFullColor, new[]
            {
                IsMonochrome ? CreateNotAvailable() : copiesTotal
            });

            // Total is printsAndLists + copiesTotal + largeColor + other + printsColor; for
            // example, 700 + 300 + 50 + 100 + 50 gives 1200.
            MeterExpression total = CalculateMeter(MeterKey.TotalCount, new[]
            {
                MeterExpression.Add(MeterExpression.Add(MeterExpression.Add(MeterExpression.Add(printsAndLists, copiesTotal), largeColor), other), printsColor)
            });
            // Black mixes raw meters with the copiesBlack result, so black copies enter through
            // that expression rather than through their raw keys.
            MeterExpression black = CalculateMeter(MeterKey.BlackCount, new[]
            {
                MeterExpression.Add(MeterExpression.Add(MeterExpression.Add(MeterExpression.Add(base[MeterKey.OtherBlack], base[MeterKey.ListBlack]), base[MeterKey.PrintsBlack]), base[MeterKey.PrintsBlackLarge]), copiesBlack)
            });
            // ColorCount gets two candidate expressions: the sum of colour meters and total minus
            // black. For example, total 1200 and black 1150 give
            // 50.
            CalculateMeter(MeterKey.ColorCount, new[]
            {
                MeterExpression.Add(MeterExpression.Add(MeterExpression.Add(MeterExpression.Add(base[MeterKey.OtherColor], listColor), copiesColor), largeColor), printsColor),
                MeterExpression.Subtract(total, black)
            });

            // Fax total is sent plus received plus other, all read straight from the base slots.
            CalculateMeter(MeterKey.FaxTotal, new[]
            {
                MeterExpression.Add(MeterExpression.Add(base[MeterKey.FaxSent], base[MeterKey.FaxReceived]), base[MeterKey.FaxOther])
            });
            // Scanned total uses the three scan meters that the fallback branch of LoadMeterValues
            // loads with LoadMeterSum.
            CalculateMeter(MeterKey.ScannedTotal, new[]
            {
                MeterExpression.Add(MeterExpression.Add(base[MeterKey.ScannedFax], base[MeterKey.ScannedCopy]), base[MeterKey.ScannedOther])
            });
            // CalculateMeter keeps a valid device-reported duplex total; only a missing one is
            // derived.
            CalculateMeter(MeterKey.DuplexTotal, new[]
            {
                MeterExpression.Add(base[MeterKey.DuplexColor], base[MeterKey.DuplexBlack])
            });
        }

        /// <summary>
        /// Fills the base meter slots in three stages: the three headline counters, then either the
        /// name/value table or the fallback list, and finally a second set of loads that runs only
        /// when a feature string is supported.
        /// </summary>
        public override void LoadMeterValues()
        {
            // TotalCount is given two strings, while ColorCount and BlackCount are given one each.
            LoadMeter(MeterKey.TotalCount, Session, new[] { StringTable.ReadString(4602), StringTable.ReadString(4649) });
            LoadMeter(MeterKey.ColorCount, Session, new[] { StringTable.ReadString(4704) });
            LoadMeter(MeterKey.BlackCount, Session, new[] { StringTable.ReadString(4781) });

            // Both SnmpClient calls share the same second argument, and the first result supplies
            // the meter names that drive the loop.
            NodeSet meterNames = SnmpClient.Invoke(StringTable.ReadString(4858), StringTable.ReadString(4917));
            // Only a non-null, non-empty name set selects the table path; if names arrive but the
            // value set is empty, neither the table loop nor the fallback loads run.
            if (meterNames != null && meterNames.Count > 0)
            {
                // A value is looked up per name by OID, so the two sets are matched by OID and not
                // by position.
                NodeSet meterValues = SnmpClient.Invoke(StringTable.ReadString(4930), StringTable.ReadString(4917));
                if (meterValues != null && meterValues.Count > 0)
                {
                    foreach (OidNode node in meterNames)
                    {
                        // A node without an OID string cannot be mapped to a value OID, so it is
                        // skipped and no meter is set for it.
                        if (node.OidString == null)
                        {
                            continue;
                        }

                        // The value OID is a fixed prefix from StringTable followed by the name
                        // node's OID with one StringTable substring removed.
                        string valueOid = StringTable.ReadString(4989) + node.OidString.Replace(StringTable.ReadString(5050), "");
                        // A name whose value OID is absent from meterValues still gets an entry,
                        // holding the not-available placeholder.
                        MeterExpression value = meterValues.ContainsOid(valueOid)
                            ? new MeterExpression(meterValues[valueOid])
                            : CreateNotAvailable();

                        // Names that MeterKeyConverter2 cannot map go to CustomMeters under their
                        // raw name, and recognised ones go to the base slot; both are indexer
                        // assignments, so a repeated name keeps the later node's value.
                        MeterKey key = MeterKeyConverter2.ParseMeterKey(node.MeterName);
                        if (key == MeterKey.Unknown)
                        {
                            CustomMeters[node.MeterName] = value;
                        }
                        else
                        {
                            base[key] = value;
                        }
                    }
                }
            }
            else
            {
                // Fallback path when no name set arrived: each meter is read individually, and
                // some keys get two strings instead of one.
                LoadMeter(MeterKey.CopiesBlack, Session, new[] { StringTable.ReadString(5111) });
                LoadMeter(MeterKey.CopiesBlackLarge, Session, new[] { StringTable.ReadString(5184) });
                LoadMeter(MeterKey.CopiesSingleColor, Session, new[] { StringTable.ReadString(5257) });
                LoadMeter(MeterKey.CopiesFullColor, Session, new[] { StringTable.ReadString(5330) });
                LoadMeter(MeterKey.CopiesTotal, Session, new[] { StringTable.ReadString(5403) });
                LoadMeter(MeterKey.CopiesTwoColor, Session, new[] { StringTable.ReadString(5476) });
                LoadMeter(MeterKey.PrintsTotal, Session, new[] { StringTable.ReadString(5549) });
                LoadMeter(MeterKey.PrintsBlack, Session, new[] { StringTable.ReadString(5622) });
                LoadMeter(MeterKey.PrintsFullColor, Session, new[] { StringTable.ReadString(5695) });
                LoadMeter(MeterKey.PrintsBlackLarge, Session, new[] { StringTable.ReadString(5768) });
                LoadMeter(MeterKey.PrintsFullColorLarge, Session, new[] { StringTable.ReadString(5841) });
                LoadMeter(MeterKey.PrintsFullColorLargeTotal, Session, new[] { StringTable.ReadString(5916) });
                LoadMeter(MeterKey.PrintsTwoColor, Session, new[] { StringTable.ReadString(5989) });
                LoadMeter(MeterKey.ListBlack, Session, new[] { StringTable.ReadString(6062) });
                LoadMeter(MeterKey.ListColor, Session, new[] { StringTable.ReadString(6135) });
                LoadMeter(MeterKey.PrintsAndListsTotal, Session, new[] { StringTable.ReadString(6208) });
                LoadMeter(MeterKey.FaxTotal, Session, new[] { StringTable.ReadString(6281), StringTable.ReadString(6354) });
                LoadMeter(MeterKey.FaxSent, Session, new[] { StringTable.ReadString(6427), StringTable.ReadString(6500) });
                LoadMeter(MeterKey.FaxReceived, Session, new[] { StringTable.ReadString(6573), StringTable.ReadString(6646) });
                LoadMeter(MeterKey.FaxOther, Session, new[] { StringTable.ReadString(6719), StringTable.ReadString(6792) });
                // The four scan meters go through LoadMeterSum, and each is given seven strings.
                LoadMeterSum(MeterKey.ScannedTotal, Session, new[]
                {
                    StringTable.ReadString(6865), StringTable.ReadString(6938), StringTable.ReadString(7013), StringTable.ReadString(7086),
                    StringTable.ReadString(7161), StringTable.ReadString(7236), StringTable.ReadString(7311)
                });
                LoadMeterSum(MeterKey.ScannedFax, Session, new[]
                {
                    StringTable.ReadString(7386), StringTable.ReadString(7459), StringTable.ReadString(7534), StringTable.ReadString(7607),
                    StringTable.ReadString(7682), StringTable.ReadString(7757), StringTable.ReadString(7832)
                });
                LoadMeterSum(MeterKey.ScannedCopy, Session, new[]
                {
                    StringTable.ReadString(7907), StringTable.ReadString(7980), StringTable.ReadString(8055), StringTable.ReadString(8128),
                    StringTable.ReadString(8203), StringTable.ReadString(8278), StringTable.ReadString(8353)
                });
                LoadMeterSum(MeterKey.ScannedOther, Session, new[]
                {
                    StringTable.ReadString(8428), StringTable.ReadString(8501), StringTable.ReadString(8576), StringTable.ReadString(8649),
                    StringTable.ReadString(8724), StringTable.ReadString(8799), StringTable.ReadString(8874)
                });
            }

            // Without this feature string the method returns here, leaving the values loaded above
            // as they are.
            if (!SupportedFeatures.Contains(StringTable.ReadString(8949)))
            {
                return;
            }

            // The three headline counters and four others are loaded again with different strings;
            // whether these replace the earlier values depends on LoadMeter.
            LoadMeter(MeterKey.TotalCount, Session, new[] { StringTable.ReadString(8964) });
            LoadMeter(MeterKey.ColorCount, Session, new[] { StringTable.ReadString(9033) });
            LoadMeter(MeterKey.BlackCount, Session, new[] { StringTable.ReadString(9102) });
            LoadMeter(MeterKey.CopiesFullColor, Session, new[] { StringTable.ReadString(9171) });
            LoadMeter(MeterKey.CopiesBlackTotal, Session, new[] { StringTable.ReadString(9242) });
            LoadMeter(MeterKey.ListColor, Session, new[] { StringTable.ReadString(9311) });
            LoadMeter(MeterKey.ListBlack, Session, new[] { StringTable.ReadString(9380) });
        }

        /// <summary>
        /// Returns a fresh MeterExpression whose Status, set through the IDisplayRow interface, is
        /// NotAvailable; it serves both for table values missing from meterValues and for colour
        /// meters on monochrome devices.
        /// </summary>
        private static MeterExpression CreateNotAvailable()
        {
            MeterExpression value = new MeterExpression();
            ((IDisplayRow)value).Status = OidConstants.Enum.NotAvailable;
            return value;
        }
    }
}
