/*
 * Turns SNMP walks of two table roots into supply entries and alias records for a device, picking
 * toner or drum kinds by row index and by whether the device is color. GetEntries walks the level
 * table, parses each row's value and trailing index, and fetches a per-index description with a
 * separate get. GetAliases walks a second root and yields records only for toner rows. Both use
 * the regexes built once in the static constructor and the handlers and target held by the base
 * class.
 */
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace App.Validation
{
    public class OidCatalog : OidProviderBase
    {
        private static readonly DiagnosticLog Log;
        private static readonly Regex LevelRegex;
        private static readonly Regex AliasRegex;
        private const int MaxCapacity = 100;

        public OidCatalog(string address, bool isColor, OidDelegates.FindHandler getHandler, OidDelegates.ExpandHandler walkHandler, string community = "public")
            : base(address, isColor, getHandler, walkHandler, community)
        {
        }

        /// <summary>
        /// Each regex escapes the dots of a string-table root, so a row matches only as that root
        /// plus one numeric component: for root R, "R.3" captures 3, while "R.3.1" and "R3" fail.
        /// </summary>
        static OidCatalog()
        {
            Log = new DiagnosticLog(StringTable.ReadString(15540), StringTable.ReadString(13506));
            LevelRegex = new Regex(string.Format(@"^{0}\.(\d+)$",
                StringTable.ReadString(15622).Replace(@".", @"\.")));
            AliasRegex = new Regex(string.Format(@"^{0}\.(\d+)$",
                StringTable.ReadString(15689).Replace(@".", @"\.")));
        }

        public override IEnumerable<OidEntry> GetEntries()
        {
            // The method is a lazy iterator, so the walk runs only when enumeration starts. Any
            // row that fails a check is skipped, so one malformed row never ends the walk.
            NodeSet nodes = WalkHandler(StringTable.ReadString(15622), Target);
            foreach (OidNode node in nodes)
            {
                if (node.OidString == null) continue;
                if (!IsValid(node)) continue;

                int level;
                if (!int.TryParse(node.Value, out level)) continue;

                Match match = LevelRegex.Match(node.OidString);
                if (!match.Success || match.Groups.Count != 2) continue;

                int index;
                if (!int.TryParse(match.Groups[1].Value, out index)) continue;

                // A level of -2 is logged with the address and index and gives no entry.
                if (level == -2)
                {
                    Log.Debug(StringTable.ReadString(16292), Address, index);
                    continue;
                }

                // A missing or blank description leaves this empty rather than dropping the row.
                string description = string.Empty;
                OidNode descriptionNode = GetHandler(
                    string.Format(StringTable.ReadString(15807), StringTable.ReadString(16432), index), Target);
                if (IsValid(descriptionNode) && !TextHelpers.IsBlank(descriptionNode.Value))
                {
                    description = descriptionNode.Value;
                }

                // Example: index 2 maps to Cyan on a color device but to Drum on a mono one; index
                // 5 on a mono device maps to None and is skipped.
                OidKind kind = GetKind(index, IsColor);
                if (kind == OidKind.None) continue;

                string name = GetName(kind);
                if (TextHelpers.IsBlank(name)) continue;

                SnmpWalker.SnmpTokenKind tokenKind = GetTokenKind(kind);
                // The parsed level is passed in two argument positions.
                yield return new OidEntry(kind, (int)tokenKind, 2, level, name, description, level, MaxCapacity, OidConstants.Enum.Percent);
            }
        }

        public IEnumerable<NamedOid> GetAliases()
        {
            NodeSet nodes = WalkHandler(StringTable.ReadString(15689), Target);
            foreach (OidNode node in nodes)
            {
                if (node.OidString == null) continue;
                if (!IsValid(node)) continue;

                Match match = AliasRegex.Match(node.OidString);
                if (!match.Success || match.Groups.Count != 2) continue;

                int index;
                if (!int.TryParse(match.Groups[1].Value, out index)) continue;

                OidKind kind = GetKind(index, IsColor);
                if (kind == OidKind.None) continue;

                // Drum rows fall to default and are skipped. The break after the yield only leaves
                // the switch, so the loop goes on with the next node.
                switch (kind)
                {
                    case OidKind.TonerBlack:
                    case OidKind.TonerCyan:
                    case OidKind.TonerMagenta:
                    case OidKind.TonerYellow:
                        yield return new NamedOid(string.Format(StringTable.ReadString(16499), GetName(kind)), node);
                        break;
                    default:
                        continue;
                }
            }
        }

        /// <summary>
        /// Color devices map 1 to 5 to black, cyan, magenta, yellow and drum. Mono devices map only
        /// 1 to black and 2 to drum. Every other index gives None.
        /// </summary>
        private static OidKind GetKind(int index, bool isColor = true)
        {
            if (isColor)
            {
                switch (index)
                {
                    case 1:
                        return OidKind.TonerBlack;
                    case 2:
                        return OidKind.TonerCyan;
                    case 3:
                        return OidKind.TonerMagenta;
                    case 4:
                        return OidKind.TonerYellow;
                    case 5:
                        return OidKind.Drum;
                    default:
                        return OidKind.None;
                }
            }

            switch (index)
            {
                case 1:
                    return OidKind.TonerBlack;
                case 2:
                    return OidKind.Drum;
            }
            return OidKind.None;
        }

        /// <summary>
        /// Any kind without a case, None included, returns null, which GetEntries treats as blank
        /// and skips.
        /// </summary>
        private static string GetName(OidKind kind)
        {
            switch (kind)
            {
                case OidKind.TonerBlack:
                    return StringTable.ReadString(10026);
                case OidKind.TonerCyan:
                    return StringTable.ReadString(10057);
                case OidKind.TonerMagenta:
                    return StringTable.ReadString(10077);
                case OidKind.TonerYellow:
                    return StringTable.ReadString(10121);
                case OidKind.Drum:
                    return StringTable.ReadString(13278);
            }
            return null;
        }

        /// <summary>
        /// All four toner kinds share Kind6 and drum uses Kind8; anything else gets Kind0.
        /// </summary>
        private static SnmpWalker.SnmpTokenKind GetTokenKind(OidKind kind)
        {
            switch (kind)
            {
                case OidKind.TonerBlack:
                case OidKind.TonerCyan:
                case OidKind.TonerMagenta:
                case OidKind.TonerYellow:
                    return SnmpWalker.SnmpTokenKind.Kind6;
                case OidKind.Drum:
                    return SnmpWalker.SnmpTokenKind.Kind8;
            }
            return SnmpWalker.SnmpTokenKind.Kind0;
        }
    }

    internal sealed class HashHelper
    {
        /// <summary>
        /// This is 32-bit FNV-1a over UTF-16 chars, not bytes: XOR each char into the hash, then
        /// multiply by the FNV prime. Null returns 0, while an empty string returns the offset
        /// basis 2166136261.
        /// </summary>
        internal static uint ComputeHash(string text)
        {
            uint hash = default(uint);
            if (text != null)
            {
                hash = 2166136261u;
                int i = 0;
                while (i < text.Length)
                {
                    hash = (text[i] ^ hash) * 16777619u;
                    i++;
                }
            }
            return hash;
        }
    }
}
