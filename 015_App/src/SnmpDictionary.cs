using System.Collections.Generic;

namespace App
{
    public class SnmpDelegates
    {
        /// <summary>
        /// Reads one OID (with the postfix appended) and gives its entry.
        /// </summary>
        public delegate OidEntry VariableGetter(string oid, string postfix);

        /// <summary>
        /// Reads the entries under an OID (with the postfix appended).
        /// </summary>
        public delegate List<OidEntry> VariableCollectionGetter(string oid, string postfix);
    }

    /// <summary>
    /// Values read over SNMP by key, with the getters and settings a Load uses to read them.
    /// </summary>
    public class SnmpDictionary<K, V> : Dictionary<K, V>
    {
        protected readonly string blankLogEntryId;
        protected readonly bool systemMaximumMeterEntries;
        protected readonly SnmpDelegates.VariableGetter variableGetter;
        protected readonly SnmpDelegates.VariableCollectionGetter variableCollectionGetter;
        protected readonly string entryIdPostfix;

        public SnmpDictionary(string blankLogEntryId, bool systemMaximumMeterEntries,
            SnmpDelegates.VariableGetter variableGetter, SnmpDelegates.VariableCollectionGetter variableCollectionGetter,
            string entryIdPostfix)
        {
            this.blankLogEntryId = blankLogEntryId;
            this.systemMaximumMeterEntries = systemMaximumMeterEntries;
            this.variableGetter = variableGetter;
            this.variableCollectionGetter = variableCollectionGetter;
            this.entryIdPostfix = entryIdPostfix;
        }
    }
}
