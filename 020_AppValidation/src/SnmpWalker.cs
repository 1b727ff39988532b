/*
 * Walks a device's SNMP table. An OID expansion lists the rows. For each row whose value is an
 * integer, the row index is taken from the OID and used to fetch the other columns of that row one
 * lookup at a time. Classify maps each row's code and resolved value type to a kind and a
 * description, and the result becomes an OidEntry. Rows missing a required column are skipped, so
 * one bad row does not end the walk.
 */
using System.Collections.Generic;

namespace App.Validation
{
    public class SnmpWalker : OidProviderBase
    {
        public SnmpWalker(string printerIP, bool isDebug, OidDelegates.FindHandler findHandler,
            OidDelegates.ExpandHandler expandHandler, string snmpCommunity = "public")
            : base(printerIP, isDebug, findHandler, expandHandler, snmpCommunity) { }

        /// <summary>
        /// This runs lazily as an iterator, so no expansion or lookup happens until the caller
        /// enumerates. Each row can cost up to six more lookups.
        /// </summary>
        public override IEnumerable<OidEntry> Walk()
        {
            NodeSet nodes = ExpandOid(StringTable.ReadString(15756), StringTable.ReadString(4917));

            foreach (OidNode node in (List<OidNode>)nodes)
            {
                // The first and second values are required. A row that lacks either, or whose
                // value is not an integer, produces no entry.
                if (!IsValid(node))
                    continue;

                int firstValue;
                if (!int.TryParse(node.Value, out firstValue))
                    continue;

                // This strips the base OID and the one character after it, so a node at the base
                // plus ".7" yields index 7. A multi-part suffix fails to parse, and the row is
                // skipped.
                string indexText = node.OidString.Remove(0, StringTable.ReadString(15756).Length + 1);
                int index;
                if (!int.TryParse(indexText, out index))
                    continue;

                OidNode secondNode = QueryColumn(15822, index);
                if (!IsValid(secondNode))
                    continue;

                int secondValue;
                if (!int.TryParse(secondNode.Value, out secondValue))
                    continue;

                // Code and detail are optional and stay 0 when absent or unparsable. A code of 0
                // makes Classify return Unknown with an empty description.
                OidNode codeNode = QueryColumn(15873, index);
                int code = 0;
                if (IsValid(codeNode))
                    int.TryParse(codeNode.Value, out code);

                OidNode detailNode = QueryColumn(15924, index);
                int detail = 0;
                if (IsValid(detailNode))
                    int.TryParse(detailNode.Value, out detail);

                string rawText = string.Empty;
                OidNode textNode = QueryColumn(277, index);
                if (IsValid(textNode))
                    rawText = textNode.Value;

                // The type is found indirectly: this column holds an index into another table, and
                // only a positive index is followed. Otherwise the type stays Null.
                int typeIndex;
                SnmpValueType valueType = SnmpValueType.Null;
                OidNode typeIndexNode = QueryColumn(15975, index);
                if (IsValid(typeIndexNode))
                {
                    if (int.TryParse(typeIndexNode.Value, out typeIndex) && typeIndex > 0)
                    {
                        OidNode typeNode = QueryColumn(16026, typeIndex);
                        if (IsValid(typeNode))
                            valueType = ParseValueType(typeNode.Value);
                    }
                }

                string description;
                OidKind kind = Classify(code, valueType, out description);
                // When Classify gives no description, as for an unrecognised code, the raw text
                // column is used instead.
                if (TextHelpers.IsBlank(description))
                    description = rawText;

                // Only when both values are zero are both replaced by -2. A single zero is kept.
                if (firstValue == 0 && secondValue == 0)
                {
                    firstValue = -2;
                    secondValue = -2;
                }

                OidEntry entry = new OidEntry(code, detail, description.Trim().ToUpper(), firstValue, secondValue, OidConstants.EntrySource.Snmp);
                entry.Kind = kind;
                ((IDisplayRow)entry).Description = rawText;
                yield return entry;
            }
        }

        /// <summary>
        /// This builds the row OID by filling a string-table template with a column string and the
        /// row index, then looks it up with the stored community. Callers check the result with
        /// IsValid.
        /// </summary>
        private OidNode QueryColumn(int columnKey, int index)
        {
            string oid = string.Format(StringTable.ReadString(15807), StringTable.ReadString(columnKey), index);
            return FindOid(oid, Community);
        }

        private static SnmpValueType ParseValueType(string value)
        {
            // Trimming and upper-casing make the match ignore case and surrounding spaces. Text
            // that matches no entry maps to Null.
            value = value.Trim().ToUpper();

            if (value == StringTable.ReadString(10026)) return SnmpValueType.Integer;
            else if (value == StringTable.ReadString(10037)) return SnmpValueType.OctetString;
            else if (value == StringTable.ReadString(10046)) return SnmpValueType.ObjectId;
            else if (value == StringTable.ReadString(10057)) return SnmpValueType.IpAddress;
            else if (value == StringTable.ReadString(10066)) return SnmpValueType.Counter32;
            else if (value == StringTable.ReadString(10077)) return SnmpValueType.Gauge32;
            else if (value == StringTable.ReadString(10092)) return SnmpValueType.TimeTicks;
            else if (value == StringTable.ReadString(10103)) return SnmpValueType.Opaque;
            else if (value == StringTable.ReadString(10110)) return SnmpValueType.Counter64;
            else if (value == StringTable.ReadString(10121)) return SnmpValueType.NoSuchInstance;
            else return SnmpValueType.Null;
        }

        /// <summary>
        /// Codes 3, 5, 6, 7 and 21 share one mapping, and code 9 uses a formatted variant of it.
        /// For example, code 9 with Gauge32 returns FormattedGauge32 and a description built from
        /// the template and "GAUGE32". In both groups, OctetString, Counter32, TimeTicks, Opaque
        /// and Null give Unknown, though the description is still set.
        /// </summary>
        private static OidKind Classify(int code, SnmpValueType valueType, out string description)
        {
            description = string.Empty;

            switch (code)
            {
                case 3:
                case 5:
                case 6:
                case 7:
                case 21:
                    // The description comes from the enum member name, so renaming a SnmpValueType
                    // member changes the text shown in entries.
                    description = valueType.ToString().ToUpper();
                    switch (valueType)
                    {
                        case SnmpValueType.Integer: return OidKind.PlainInteger;
                        case SnmpValueType.ObjectId: return OidKind.PlainObjectId;
                        case SnmpValueType.IpAddress: return OidKind.PlainIpAddress;
                        case SnmpValueType.Gauge32: return OidKind.PlainGauge32;
                        case SnmpValueType.Counter64: return OidKind.PlainCounter64;
                        case SnmpValueType.NoSuchInstance: return OidKind.PlainNoSuchInstance;
                        default: return OidKind.Unknown;
                    }

                case 4:
                    description = StringTable.ReadString(10186);
                    return OidKind.Device;

                case 9:
                    description = string.Format(StringTable.ReadString(10145), valueType.ToString().ToUpper());
                    switch (valueType)
                    {
                        case SnmpValueType.Integer: return OidKind.FormattedInteger;
                        case SnmpValueType.ObjectId: return OidKind.FormattedObjectId;
                        case SnmpValueType.IpAddress: return OidKind.FormattedIpAddress;
                        case SnmpValueType.Gauge32: return OidKind.FormattedGauge32;
                        case SnmpValueType.Counter64: return OidKind.FormattedCounter64;
                        case SnmpValueType.NoSuchInstance: return OidKind.FormattedNoSuchInstance;
                        default: return OidKind.Unknown;
                    }

                case 15:
                    description = StringTable.ReadString(10134);
                    return OidKind.Special;

                case 20:
                    description = StringTable.ReadString(10162);
                    return OidKind.Notice;

                case 32:
                    description = StringTable.ReadString(10171);
                    return OidKind.Extended;

                default:
                    return OidKind.Unknown;
            }
        }

        /// <summary>
        /// Null is the fallback both when no type column is found and when ParseValueType matches
        /// nothing.
        /// </summary>
        public enum SnmpValueType
        {
            Integer = 0,
            OctetString = 1,
            ObjectId = 2,
            IpAddress = 3,
            Counter32 = 4,
            Gauge32 = 5,
            TimeTicks = 6,
            Opaque = 7,
            Null = 8,
            Counter64 = 9,
            NoSuchInstance = 10,
        }

        /// <summary>
        /// The values are explicit and leave gaps, so casting an unlisted number such as 5 gives an
        /// unnamed value instead of failing.
        /// </summary>
        public enum SnmpErrorCode
        {
            TooBig = 1,
            NoSuchName = 2,
            BadValue = 3,
            ReadOnly = 4,
            WrongType = 7,
            WrongLength = 8,
            NoCreation = 11,
            InconsistentValue = 12,
            ResourceUnavailable = 13,
            CommitFailed = 14,
            UndoFailed = 15,
            AuthorizationError = 16,
            NotWritable = 17,
            InconsistentName = 18,
            UnknownError = 19,
        }

        public enum SnmpTokenKind
        {
            Kind0 = 0,
            Kind1 = 1,
            Kind2 = 2,
            Kind3 = 3,
            Kind4 = 4,
            Kind5 = 5,
            Kind6 = 6,
            Kind7 = 7,
            Kind8 = 8,
            Kind9 = 9,
            Kind10 = 10,
            Kind11 = 11,
            Kind12 = 12,
            Kind13 = 13,
            Kind14 = 14,
            Kind15 = 15,
            Kind16 = 16,
            Kind17 = 17,
            Kind18 = 18,
            Kind19 = 19,
            Kind20 = 20,
            Kind21 = 21,
            Kind22 = 22,
            Kind23 = 23,
            Kind24 = 24,
            Kind25 = 25,
            Kind26 = 26,
            Kind27 = 27,
            Kind28 = 28,
            Kind29 = 29,
            Kind30 = 30,
            Kind31 = 31,
            Kind32 = 32,
            Kind33 = 33,
            Kind34 = 34,
        }
    }
}
