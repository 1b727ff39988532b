/*
 * Builds supply records (consumables and wear parts) for one device. It does this by combining a
 * generic SNMP walk with a per-usage table that is read column by column through the inherited
 * FindNode and ExpandNodes delegates. GetRecords is the entry point: it pulls from
 * GetStandardRecords, which yields the walker's entries and then, unless the device description
 * matches the tertiary terms, the vendor-table entries from GetVendorRecords. Each entry gets a
 * category and a display name from the GetKind and GetKindName mappings. All three producers are
 * lazy iterators, so no SNMP query runs until the caller enumerates, and stopping early skips the
 * remaining queries.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace App.Validation
{
	internal class SupplyReport : OidProviderBase
	{
		internal SupplyReport(string description, bool option, OidDelegates.FindHandler findNode, OidDelegates.ExpandHandler expandNodes, string community = "public")
			: base(description, option, findNode, expandNodes, community)
		{
		}

		private static readonly DiagnosticLog Log = new DiagnosticLog(StringTable.ReadString(13453), StringTable.ReadString(13506));

		/// <summary>
		/// Case-insensitive regex patterns per usage and color, used only by GetKind(string) to
		/// infer a category from a walked entry's name; the first pattern that matches decides the
		/// result. Belt, Fuser and WasteToner are keyed by ColorIndex.None because GetKind ignores
		/// color for them.
		/// </summary>
		private static readonly Dictionary<UsageIndex, Dictionary<ColorIndex, string>> ColorUsageToMatcher =
			new Dictionary<UsageIndex, Dictionary<ColorIndex, string>>()
			{
				{ UsageIndex.Toner, new Dictionary<ColorIndex, string>()
					{ { ColorIndex.Black, StringTable.ReadString(13523) },
					  { ColorIndex.Cyan, StringTable.ReadString(13612) },
					  { ColorIndex.Magenta, StringTable.ReadString(13699) },
						{ ColorIndex.Yellow, StringTable.ReadString(13792) },
						{ ColorIndex.White, StringTable.ReadString(13883) },
						{ ColorIndex.Clear, StringTable.ReadString(13960) }
					} },
				{ UsageIndex.Drum, new Dictionary<ColorIndex, string>()
					{ { ColorIndex.Black, StringTable.ReadString(14037) },
					  { ColorIndex.Cyan, StringTable.ReadString(14114) },
					  { ColorIndex.Magenta, StringTable.ReadString(14189) },
						{ ColorIndex.Yellow, StringTable.ReadString(14270) },
						{ ColorIndex.White, StringTable.ReadString(14349) },
						{ ColorIndex.Clear, StringTable.ReadString(14426) }
					} },
				{ UsageIndex.Belt, new Dictionary<ColorIndex, string>()
					{ { ColorIndex.None, StringTable.ReadString(14503) },
					} },
				{ UsageIndex.Fuser, new Dictionary<ColorIndex, string>()
					{ { ColorIndex.None, StringTable.ReadString(14584) },
					} },
				{ UsageIndex.WasteToner, new Dictionary<ColorIndex, string>()
					{ { ColorIndex.None, StringTable.ReadString(14639) },
					} }
			};

		/// <summary>
		/// The numeric values matter: ToColorIndex maps the index taken from a vendor OID onto
		/// these by value, so 1 is Black and 6 is Clear, and any other number becomes None.
		/// </summary>
		private enum ColorIndex
		{
			None,
			Black,
			Cyan,
			Magenta,
			Yellow,
			White,
			Clear
		}

		/// <summary>
		/// Each non-Unknown value is formatted into the vendor base OID as its integer, so changing
		/// a number changes which table is queried.
		/// </summary>
		private enum UsageIndex
		{
			Unknown = 0,
			Toner = 3,
			Drum = 4,
			Belt = 5,
			Fuser = 6,
			Oil = 7,
			WasteToner = 8,
			Stapler = 9,
			Puncher = 10,
			AntiStaticBrush = 11,
			PattingRoller = 12
		}

		private enum RecordField
		{
			Label = 2,
			Capacity = 3,
			Total = 4,
			Kind = 5,
			Level = 6
		}

		public override IEnumerable<OidEntry> GetRecords()
		{
			foreach (OidEntry entry in GetStandardRecords())
			{
				// Entries whose Capacity is -2 are logged with the device description and dropped,
				// not yielded.
				if (entry.Capacity == -2)
				{
					Log.Write(StringTable.ReadString(16077), new object[] { Description, ((IDisplayRow)entry).Name });
					continue;
				}
				// Percent is set only when Total is positive and not below Capacity. For example,
				// Capacity 40 and Total 200 gives 20.0; Capacity 250 and Total 200 leaves Percent
				// unset.
				if (entry.Total > 0 && entry.Total >= entry.Capacity)
				{
					entry.Percent = Math.Round((double)entry.Capacity / (double)entry.Total * 100d, 1);
				}
				yield return entry;
			}
		}

		private IEnumerable<OidEntry> GetStandardRecords()
		{
			SnmpWalker walker = new SnmpWalker(Description, Option, FindNode, ExpandNodes, Community);
			foreach (OidEntry entry in walker.Walk())
			{
				// When the description matches the secondary terms, walker entries with TypeCode 4
				// are skipped; the same terms also suppress vendor WasteToner rows.
				if (entry.TypeCode == 4 && KeywordValidator.MatchesSecondaryTerms(Description))
				{
					continue;
				}
				// A zero Total for Kind 19 with TypeCode 3 or 21 is replaced by 100, so the
				// percent step in GetRecords can compute a value for these entries.
				if (entry.Total == 0 && (int)entry.Kind == 19)
				{
					if (entry.TypeCode == 3 || entry.TypeCode == 21)
					{
						entry.Total = 100;
					}
				}
				if (entry.Category == OidKind.Unknown)
				{
					entry.Category = GetKind(((IDisplayRow)entry).Name);
				}
				((IDisplayRow)entry).Name = GetKindName(entry.Category, ((IDisplayRow)entry).Name);
				yield return entry;
			}

			if (KeywordValidator.MatchesTertiaryTerms(Description))
			{
				yield break;
			}

			foreach (OidEntry entry in GetVendorRecords())
			{
				yield return entry;
			}
		}

		private IEnumerable<OidEntry> GetVendorRecords()
		{
			// When the description matches the quaternary terms, wear parts skip the mode query
			// and are treated as using the fixed mode string, so their level is inverted below.
			bool countsUp = KeywordValidator.MatchesQuaternaryTerms(Description);
			foreach (UsageIndex usage in Enum.GetValues(typeof(UsageIndex)))
			{
				if (usage == UsageIndex.Unknown)
				{
					continue;
				}
				if (usage == UsageIndex.WasteToner && KeywordValidator.MatchesSecondaryTerms(Description))
				{
					continue;
				}

				// The five column OIDs are the base OID for this usage plus suffixes 2 to 6; rows
				// are then addressed by appending the color index to a column.
				string baseOid = string.Format(StringTable.ReadString(16198), StringTable.ReadString(16221), (int)usage);
				string labelOid = string.Format(StringTable.ReadString(15807), baseOid, 2);
				string levelOid = string.Format(StringTable.ReadString(15807), baseOid, 3);
				string maximumOid = string.Format(StringTable.ReadString(15807), baseOid, 4);
				string statusOid = string.Format(StringTable.ReadString(15807), baseOid, 5);
				string modeOid = string.Format(StringTable.ReadString(15807), baseOid, 6);

				// Rows are discovered by expanding the level column; every other column is looked
				// up per row with FindNode.
				foreach (OidNode node in ExpandNodes(levelOid, Community))
				{
					if (!IsValid(node))
					{
						continue;
					}
					int level;
					if (!int.TryParse(node.Value, out level))
					{
						continue;
					}

					int index = 0;
					ColorIndex color = ColorIndex.None;
					// The row's trailing index is extracted with a regex built from the level OID.
					// If the pattern does not match, the row is treated as Black with index 0. If
					// it matches but the group is not an integer, color stays None and index 0.
					// Index 0 makes the later lookups use the bare column OID.
					if (node.OidString != null)
					{
						string pattern = string.Format(StringTable.ReadString(15597), levelOid.Replace(StringTable.ReadString(15016), StringTable.ReadString(15019)));
						Match match = Regex.Match(node.OidString, pattern);
						if (match.Success && match.Groups.Count == 2)
						{
							if (int.TryParse(match.Groups[1].Value, out index))
							{
								color = ToColorIndex(index);
							}
						}
						else
						{
							color = ColorIndex.Black;
						}
					}

					OidKind kind = GetKind(usage, color);

					int maximum;
					// For Fuser rows on descriptions containing that string, the maximum is fixed
					// at 300000 instead of being queried, so such rows are never dropped for a
					// missing maximum.
					if (Description.Contains(StringTable.ReadString(12464)) && usage == UsageIndex.Fuser)
					{
						maximum = 300000;
					}
					else
					{
						string maximumPath = index <= 0 ? maximumOid : string.Format(StringTable.ReadString(15807), maximumOid, index);
						OidNode maximumNode = FindNode(maximumPath, Community);
						if (!IsValid(maximumNode))
						{
							continue;
						}
						// Rows with an unreadable or non-positive maximum are skipped, which also
						// keeps the inversion below from working against a zero bound.
						if (!int.TryParse(maximumNode.Value, out maximum) || maximum <= 0)
						{
							continue;
						}
					}

					bool isWearPart = usage == UsageIndex.WasteToner || usage == UsageIndex.Belt || usage == UsageIndex.Drum || usage == UsageIndex.Fuser;
					string mode;
					if (isWearPart & countsUp)
					{
						mode = StringTable.ReadString(16278);
					}
					else
					{
						string modePath = index <= 0 ? modeOid : string.Format(StringTable.ReadString(15807), modeOid, index);
						OidNode modeNode = FindNode(modePath, Community);
						mode = modeNode.Value;
						// A missing mode instance is replaced by a default mode string; any other
						// invalid status or a blank value drops the row.
						if (modeNode.Status == OidConstants.Enum.NoSuchInstance)
						{
							mode = StringTable.ReadString(16283);
						}
						else if (modeNode.Status != OidConstants.Enum.Valid || TextHelpers.IsBlank(mode))
						{
							continue;
						}
					}

					// In this mode the device reports usage rather than remaining amount, so level
					// becomes maximum minus level. For example, maximum 1000 and level 300 gives
					// 700. A wear part already past its maximum is clamped to 0; for other usages
					// the difference can go negative.
					if (!TextHelpers.IsBlank(mode) && mode.Trim().ToUpper() == StringTable.ReadString(16278))
					{
						if (level > maximum && isWearPart)
						{
							level = 0;
						}
						else
						{
							level = maximum - level;
						}
					}

					string label = string.Empty;
					string labelPath = index <= 0 ? labelOid : string.Format(StringTable.ReadString(15807), labelOid, index);
					OidNode labelNode = FindNode(labelPath, Community);
					if (IsValid(labelNode) && !TextHelpers.IsBlank(labelNode.Value))
					{
						label = labelNode.Value;
					}

					// The label only becomes the name when the kind is Unknown, such as Toner or
					// Drum with color None.
					string name = GetKindName(kind, label);
					SnmpWalker.SnmpTokenKind tokenKind = GetTokenKind(usage);

					int errorCode = 0;
					string statusPath = index <= 0 ? statusOid : string.Format(StringTable.ReadString(15807), statusOid, index);
					OidNode statusNode = FindNode(statusPath, Community);
					if (IsValid(statusNode) && !TextHelpers.IsBlank(statusNode.Value))
					{
						// Any non-blank status text becomes an error code; text that matches none
						// of the three known strings maps to NoSuchName.
						errorCode = (int)ParseErrorCode(statusNode.Value);
					}

					OidEntry entry = new OidEntry((int)tokenKind, errorCode, name, level, maximum, OidConstants.Enum.Valid);
					entry.Category = kind;
					((IDisplayRow)entry).Label = label;
					yield return entry;
				}
			}
		}

		/// <summary>
		/// Compares against the enum's numeric values, so unmatched values such as 7 or -1 fall
		/// back to None.
		/// </summary>
		private static ColorIndex ToColorIndex(int value)
		{
			foreach (ColorIndex color in Enum.GetValues(typeof(ColorIndex)))
			{
				if (value == (int)color)
				{
					return color;
				}
			}
			return ColorIndex.None;
		}

		private static OidKind GetKind(string name)
		{
			foreach (KeyValuePair<UsageIndex, Dictionary<ColorIndex, string>> usage in ColorUsageToMatcher)
			{
				foreach (KeyValuePair<ColorIndex, string> color in usage.Value)
				{
					if (Regex.Match(name, color.Value, RegexOptions.IgnoreCase).Success)
					{
						return GetKind(usage.Key, color.Key);
					}
				}
			}
			return OidKind.Unknown;
		}

		/// <summary>
		/// Toner and Drum need a real color: with None, or any other color, they break out of the
		/// inner switch and return Unknown. Every other usage ignores color, and Unknown maps to
		/// Unknown.
		/// </summary>
		private static OidKind GetKind(UsageIndex usage, ColorIndex color)
		{
			switch (usage)
			{
				case UsageIndex.Toner:
					switch (color)
					{
						case ColorIndex.Black:
							return OidKind.TonerBlack;
						case ColorIndex.Cyan:
							return OidKind.TonerCyan;
						case ColorIndex.Magenta:
							return OidKind.TonerMagenta;
						case ColorIndex.Yellow:
							return OidKind.TonerYellow;
						case ColorIndex.White:
							return OidKind.TonerWhite;
						case ColorIndex.Clear:
							return OidKind.TonerClear;
					}
					break;
				case UsageIndex.Drum:
					switch (color)
					{
						case ColorIndex.Black:
							return OidKind.DrumBlack;
						case ColorIndex.Cyan:
							return OidKind.DrumCyan;
						case ColorIndex.Magenta:
							return OidKind.DrumMagenta;
						case ColorIndex.Yellow:
							return OidKind.DrumYellow;
						case ColorIndex.White:
							return OidKind.DrumWhite;
						case ColorIndex.Clear:
							return OidKind.DrumClear;
					}
					break;
				case UsageIndex.Belt:
					return OidKind.Belt;
				case UsageIndex.Fuser:
					return OidKind.Fuser;
				case UsageIndex.WasteToner:
					return OidKind.WasteToner;
				case UsageIndex.Oil:
					return OidKind.Oil;
				case UsageIndex.Stapler:
					return OidKind.Stapler;
				case UsageIndex.Puncher:
					return OidKind.Puncher;
				case UsageIndex.AntiStaticBrush:
					return OidKind.AntiStaticBrush;
				case UsageIndex.PattingRoller:
					return OidKind.PattingRoller;
			}
			return OidKind.Unknown;
		}

		/// <summary>
		/// The label is only used for kinds without a fixed name. It must not be null there,
		/// because Trim is called on it.
		/// </summary>
		private static string GetKindName(OidKind kind, string label)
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
				case OidKind.TonerWhite:
					return StringTable.ReadString(13010);
				case OidKind.TonerClear:
					return StringTable.ReadString(13021);
				case OidKind.DrumBlack:
					return StringTable.ReadString(13032);
				case OidKind.DrumCyan:
					return StringTable.ReadString(13069);
				case OidKind.DrumMagenta:
					return StringTable.ReadString(13104);
				case OidKind.DrumYellow:
					return StringTable.ReadString(13145);
				case OidKind.DrumWhite:
					return StringTable.ReadString(13184);
				case OidKind.DrumClear:
					return StringTable.ReadString(13221);
				case OidKind.Belt:
					return StringTable.ReadString(13258);
				case OidKind.Fuser:
					return StringTable.ReadString(13267);
				case OidKind.WasteToner:
					return StringTable.ReadString(13278);
				case OidKind.Oil:
					return StringTable.ReadString(13301);
				case OidKind.Stapler:
					return StringTable.ReadString(13308);
				case OidKind.Puncher:
					return StringTable.ReadString(13323);
				case OidKind.AntiStaticBrush:
					return StringTable.ReadString(13338);
				case OidKind.PattingRoller:
					return StringTable.ReadString(13373);
				default:
					return label.Trim();
			}
		}

		/// <summary>
		/// Several usages share Kind1. The default, Kind2, covers Unknown, which GetVendorRecords
		/// never passes.
		/// </summary>
		private static SnmpWalker.SnmpTokenKind GetTokenKind(UsageIndex usage)
		{
			switch (usage)
			{
				case UsageIndex.Toner:
					return SnmpWalker.SnmpTokenKind.Kind3;
				case UsageIndex.Drum:
					return SnmpWalker.SnmpTokenKind.Kind9;
				case UsageIndex.Fuser:
					return SnmpWalker.SnmpTokenKind.Kind15;
				case UsageIndex.Oil:
					return SnmpWalker.SnmpTokenKind.Kind11;
				case UsageIndex.WasteToner:
					return SnmpWalker.SnmpTokenKind.Kind4;
				case UsageIndex.Stapler:
					return SnmpWalker.SnmpTokenKind.Kind32;
				case UsageIndex.Belt:
				case UsageIndex.Puncher:
				case UsageIndex.AntiStaticBrush:
				case UsageIndex.PattingRoller:
					return SnmpWalker.SnmpTokenKind.Kind1;
				default:
					return SnmpWalker.SnmpTokenKind.Kind2;
			}
		}

		/// <summary>
		/// Input is trimmed and upper-cased before comparison, so the table strings must be
		/// upper-case to match.
		/// </summary>
		private static SnmpWalker.SnmpErrorCode ParseErrorCode(string value)
		{
			value = value.Trim().ToUpper();
			if (value == StringTable.ReadString(13402))
			{
				return SnmpWalker.SnmpErrorCode.WrongType;
			}
			if (value == StringTable.ReadString(13425))
			{
				return SnmpWalker.SnmpErrorCode.WrongLength;
			}
			if (value == StringTable.ReadString(13438))
			{
				return SnmpWalker.SnmpErrorCode.UnknownError;
			}
			return SnmpWalker.SnmpErrorCode.NoSuchName;
		}
	}
}
