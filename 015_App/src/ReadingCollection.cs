using System;
using System.Collections.Generic;

namespace App
{
    /// <summary>   
    /// A collection that holds meter names and meter values.
    /// </summary>
    public abstract class ReadingCollection : SnmpDictionary<DalmeBex.DCA.Common.ScanData.MeterKey, MeterReading>
    {
        /// <summary>
        /// Readings that were taken from the fallback values.
        /// </summary>
        public readonly Dictionary<DalmeBex.DCA.Common.ScanData.MeterKey, MeterReading> Readings;

        public abstract void Load();

        protected ReadingCollection(
            string blankLogEntryId, bool systemMaximumMeterEntries,
            SnmpDelegates.VariableGetter variableGetter, SnmpDelegates.VariableCollectionGetter variableCollectionGetter,
            string entryIdPostfix)
            : base(blankLogEntryId, systemMaximumMeterEntries, variableGetter, variableCollectionGetter, entryIdPostfix)
        {
            this.Readings = new Dictionary<DalmeBex.DCA.Common.ScanData.MeterKey, MeterReading>();
        }

        /// <summary>
        /// Each value overwrites any existing entry for its key; a negative value is stored with
        /// Failed status rather than skipped.
        /// </summary>
        public void AddReadings(Dictionary<DalmeBex.DCA.Common.ScanData.MeterKey, decimal> values)
        {
            foreach (KeyValuePair<DalmeBex.DCA.Common.ScanData.MeterKey, decimal> pair in values)
            {
                decimal value = pair.Value;
                MeterReading dt = new MeterReading() {
                    Value = value,
                    Status = Math.Sign(value) == -1
                        ? Common2.Enum.Failed
                        : Common2.Enum.Success
                };
                this[pair.Key] = dt;
            }
        }

        /// <summary>
        /// Checks that the meter dictionary contains the specified values.
        /// </summary>
        /// <param name="meterComparison">Meter dictionary to check.</param>
        /// <returns>True if the meter dictionary matches the given meter dictionary, False if not.</returns>
        public bool SameReadings(Dictionary<DalmeBex.DCA.Common.ScanData.MeterKey, decimal> meterComparison)
        {
            // A null comparison dictionary gives a null count, which never equals this count, so
            // the method returns false instead of throwing.
            if (this.Count != meterComparison?.Count)
            {
                return false;
            }

            var comparer = EqualityComparer<decimal>.Default;
            foreach (KeyValuePair<DalmeBex.DCA.Common.ScanData.MeterKey, MeterReading> pair in this)
            {
                // Only the typed values are compared; status is ignored, so a Failed reading of -1
                // matches a -1 in the comparison.
                if (!meterComparison.TryGetValue(pair.Key, out decimal value))
                {
                    return false;
                }

                if (!comparer.Equals(pair.Value.TypedValue, value))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Gets OID data values. Loops through each OID until a value is returned.
        /// </summary>
        /// <param name="meterKey">Meter index to look at.</param>
        /// <param name="oids">One or more meter OIDs to loop through.</param>
        protected void SetFirstAvailable(DalmeBex.DCA.Common.ScanData.MeterKey meterKey, SnmpDelegates.VariableGetter snmpGetMethodDelegate, params string[] oids)
        {
            // Tries each OID in order and keeps the first whose status is not Unknown, even Failed
            // or negative. If every OID is Unknown the key is left unchanged and no entry is
            // added.
            foreach (string oid in oids)
            {
                var dt = snmpGetMethodDelegate(oid, Resources.SnmpMapping.OIDPostfix);
                if (dt.Status != Common2.Enum.Unknown)
                {
                    this[meterKey] = new MeterReading(dt);
                    return;
                }
            }
        }
        
        /// <summary>
        /// Gets OID data values, storing each one, until a positive value is returned.
        /// </summary>
        /// <param name="meterKey">Meter index to look at.</param>
        /// <param name="oids">One or more meter OIDs to loop through.</param>
        protected void SetFirstPositive(DalmeBex.DCA.Common.ScanData.MeterKey meterKey, SnmpDelegates.VariableGetter snmpGetMethodDelegate, params string[] oids)
        {
            // Every attempt overwrites the key, so when no OID gives a positive value the last
            // OID's reading remains stored.
            foreach (string oid in oids)
            {
                MeterReading dt = new MeterReading(snmpGetMethodDelegate(oid, Resources.SnmpMapping.OIDPostfix));
                this[meterKey] = dt;

                if (dt.IsPositive())
                {
                    return;
                }
            }
        }

        /// <summary>
        /// Gets OID data values, storing each one, until a value greater than zero is returned.
        /// </summary>
        /// <param name="meterKey">Meter index to look at.</param>
        /// <param name="oids">One or more meter OIDs to loop through.</param>
        protected void SetFirstPositiveNonZero(DalmeBex.DCA.Common.ScanData.MeterKey meterKey, SnmpDelegates.VariableGetter snmpGetMethodDelegate, params string[] oids)
        {
            // Like SetFirstPositive but zero does not stop the loop; with readings 0 then 12 the
            // stored value is 12, and with 0 then -1 it is -1.
            foreach (string oid in oids)
            {
                MeterReading dt = new MeterReading(snmpGetMethodDelegate(oid, Resources.SnmpMapping.OIDPostfix));
                this[meterKey] = dt;
                if (dt.IsPositive())
                {
                    if (dt.TypedValue > 0)
                    {
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// A positive reading already stored wins; otherwise the first positive fallback is
        /// recorded in Readings, not in this collection.
        /// </summary>
        protected MeterReading ResolveReading(DalmeBex.DCA.Common.ScanData.MeterKey meterKey, params MeterReading[] values)
        {
            if (ContainsKey(meterKey) && this[meterKey].IsPositive())
            {
                return this[meterKey];
            }

            foreach (MeterReading value in values)
            {
                if (value.IsPositive())
                {
                    Readings[meterKey] = value;
                    return value;
                }
            }

            // A fresh Unknown reading is returned when nothing positive is found, and Readings is
            // left untouched.
            return new MeterReading() { Status = Common2.Enum.Unknown };
        }
    }
}
