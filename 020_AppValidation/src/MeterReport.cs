/*
 * Defines display labels for meter keys and a meter report that registers meter expressions and
 * renders selected readings as text. MeterReport builds on MeterScanBase: Populate registers
 * meters through AddMeter, Reset clears Queries, and ToString walks the report's own
 * key/expression pairs. When UseExtendedMeters is set, AddMeters registers fifteen keys, one per
 * key that MeterKeyLabels.GetLabel knows; otherwise it registers six. ToString reports only
 * readings above zero whose status equals Disabled, each labelled through GetLabel.
 */
using System;

#region DalmeBex.DCA.Vendors/cs.cs

namespace App.Validation
{
    using MeterKey = DalmeBex.DCA.Common.ScanData.MeterKey;

    #region MeterKeyLabels

    /// <summary>
    /// Static lookup from a MeterKey to a display string taken from StringTable.
    /// </summary>
    public class MeterKeyLabels
    {
        #region GetLabel

        /// <summary>
        /// Each of the fifteen listed keys maps to one fixed StringTable id, and every return exits
        /// the method directly, so no case falls through to the next.
        /// </summary>
        public static string GetLabel( MeterKey meterKey )
        {
            switch( meterKey ) {
            case MeterKey.Total_Color_Impressions:                { return StringTable.ReadString( 10209 ); }
            case MeterKey.Highlight_Color_Impressions:            { return StringTable.ReadString( 10264 ); }
            case MeterKey.Mono_Impressions:                       { return StringTable.ReadString( 10329 ); }
            case MeterKey.Black_Impressions_in_Color_Mode:        { return StringTable.ReadString( 10392 ); }
            case MeterKey.Color_Small_Impressions:                { return StringTable.ReadString( 10461 ); }
            case MeterKey.Color_Large_Impressions:                { return StringTable.ReadString( 10528 ); }
            case MeterKey.Mono_Small_Impressions:                 { return StringTable.ReadString( 10585 ); }
            case MeterKey.Mono_Large_Impressions:                 { return StringTable.ReadString( 10642 ); }
            case MeterKey.Total_Black_Impressions:                { return StringTable.ReadString( 10697 ); }
            case MeterKey.Total_Small_Impressions:                { return StringTable.ReadString( 10758 ); }
            case MeterKey.Total_Large_Impressions:                { return StringTable.ReadString( 10817 ); }
            case MeterKey.Black_Impressions_in_Black_Mode:        { return StringTable.ReadString( 10884 ); }
            case MeterKey.Black_Small_Impressions_in_Black_Mode:  { return StringTable.ReadString( 10949 ); }
            case MeterKey.Black_Large_Impressions_in_Black_Mode:  { return StringTable.ReadString( 11020 ); }
            case MeterKey.Black_Small_Impressions_in_Color_Mode:  { return StringTable.ReadString( 11089 ); }
            }
            // Any key not listed above gets an empty string rather than an exception, so callers
            // such as ToString still format a line, only without a label.
            return "";
        }

        #endregion

    }

    #endregion

    #region MeterReport

    /// <summary>
    /// Meter report for one host, whose connection settings and handlers are held by the base
    /// class.
    /// </summary>
    public class MeterReport : MeterScanBase
    {
        #region Constructor

        /// <summary>
        /// All arguments go unchanged to MeterScanBase, and the community string defaults to
        /// "public" when the caller omits it.
        /// </summary>
        public MeterReport( string host, bool detailed, OidDelegates.FindHandler findHandler, OidDelegates.ExpandHandler expandHandler, string community = "public" )
            : base( host, detailed, findHandler, expandHandler, community )
        {
        }

        #endregion

        #region PublicOverrides

        /// <summary>
        /// Only Queries is cleared here, so calling Reset before Populate lets meters be registered
        /// again without the earlier entries in Queries.
        /// </summary>
        public override void Reset()
        {
            Queries.Clear();
        }

        #region Populate

        /// <summary>
        /// Populate registers meters and nothing else, so calling it twice without Reset calls
        /// AddMeter a second time for the same keys.
        /// </summary>
        public override void Populate()
        {
            AddMeters();
        }

        #endregion

        #endregion

        #region AddMeters

        /// <summary>
        /// Registers each meter key with Operation and one or two expression strings, picking the
        /// key set by UseExtendedMeters and then adding three keys common to both modes.
        /// </summary>
        private void AddMeters()
        {
            // The extended branch registers twelve keys. Each expression is a StringTable format
            // (ids 11146, 11230, 11322 or 11333) filled with one StringTable argument, and the
            // argument ids form pairs: 11157 with 11241, 11419 with 11492, and 11344 on its own.
            // Example: Mono_Small_Impressions gets format 11146 with 11157, then format 11230 with
            // 11241.
            if( UseExtendedMeters ) {

                #region BFP Mono_Small_Impressions

                AddMeter( MeterKey.Mono_Small_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11157 ) ),
                    string.Format( StringTable.ReadString( 11230 ), StringTable.ReadString( 11241 ) )
                );

                #endregion

                #region BFP Mono_Large_Impressions

                AddMeter( MeterKey.Mono_Large_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11322 ), StringTable.ReadString( 11157 ) ),
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11241 ) )
                );

                #endregion

                #region BFP Total_Black_Impressions

                AddMeter( MeterKey.Total_Black_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11333 ), StringTable.ReadString( 11157 ) ),
                    string.Format( StringTable.ReadString( 11322 ), StringTable.ReadString( 11241 ) )
                );

                #endregion

                #region BFP Total_Small_Impressions

                AddMeter( MeterKey.Total_Small_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11230 ), StringTable.ReadString( 11157 ) ),
                    string.Format( StringTable.ReadString( 11333 ), StringTable.ReadString( 11241 ) )
                );

                #endregion

                #region BFP Total_Large_Impressions

                // From here to the end of the 11344 group, each key gets a single expression,
                // unlike the two-expression keys above.
                AddMeter( MeterKey.Total_Large_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11344 ) )
                );

                #endregion

                #region BFP Black_Impressions_in_Black_Mode

                AddMeter( MeterKey.Black_Impressions_in_Black_Mode, Operation,
                    string.Format( StringTable.ReadString( 11322 ), StringTable.ReadString( 11344 ) )
                );

                #endregion

                #region BFP Black_Small_Impressions_in_Black_Mode

                AddMeter( MeterKey.Black_Small_Impressions_in_Black_Mode, Operation,
                    string.Format( StringTable.ReadString( 11333 ), StringTable.ReadString( 11344 ) )
                );

                #endregion

                #region BFP Black_Large_Impressions_in_Black_Mode

                AddMeter( MeterKey.Black_Large_Impressions_in_Black_Mode, Operation,
                    string.Format( StringTable.ReadString( 11230 ), StringTable.ReadString( 11344 ) )
                );

                #endregion

                #region BFP Highlight_Color_Impressions

                // Same pattern of formats as the first group, but filled with arguments 11419 and
                // 11492 in place of 11157 and 11241.
                AddMeter( MeterKey.Highlight_Color_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11419 ) ),
                    string.Format( StringTable.ReadString( 11230 ), StringTable.ReadString( 11492 ) )
                );

                #endregion

                #region BFP Mono_Impressions

                AddMeter( MeterKey.Mono_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11322 ), StringTable.ReadString( 11419 ) ),
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11492 ) )
                );

                #endregion

                #region BFP Black_Impressions_in_Color_Mode

                AddMeter( MeterKey.Black_Impressions_in_Color_Mode, Operation,
                    string.Format( StringTable.ReadString( 11333 ), StringTable.ReadString( 11419 ) ),
                    string.Format( StringTable.ReadString( 11322 ), StringTable.ReadString( 11492 ) )
                );

                #endregion

                #region BFP Color_Small_Impressions

                AddMeter( MeterKey.Color_Small_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11230 ), StringTable.ReadString( 11419 ) ),
                    string.Format( StringTable.ReadString( 11333 ), StringTable.ReadString( 11492 ) )
                );

                #endregion
            }
            else {

                #region BFP Mono_Small_Impressions

                // Same key and first expression as the extended Mono_Small_Impressions entry; only
                // the second expression differs.
                AddMeter( MeterKey.Mono_Small_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11157 ) ),
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11241 ) )
                );

                #endregion

                #region BFP Total_Large_Impressions

                AddMeter( MeterKey.Total_Large_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11344 ) )
                );

                #endregion

                #region BFP Highlight_Color_Impressions

                AddMeter( MeterKey.Highlight_Color_Impressions, Operation,
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11419 ) ),
                    string.Format( StringTable.ReadString( 11146 ), StringTable.ReadString( 11492 ) )
                );

                #endregion
            }

            #region BFP Total_Color_Impressions

            AddMeter( MeterKey.Total_Color_Impressions, Operation,
                StringTable.ReadString( 11575 ),
                StringTable.ReadString( 11652 )
            );

            #endregion

            #region BFP Color_Large_Impressions

            AddMeter( MeterKey.Color_Large_Impressions, Operation,
                StringTable.ReadString( 11739 ),
                StringTable.ReadString( 11816 )
            );

            #endregion

            #region BFP Black_Small_Impressions_in_Color_Mode

            // Only one expression is given for this key.
            AddMeter( MeterKey.Black_Small_Impressions_in_Color_Mode, Operation,
                StringTable.ReadString( 11903 )
            );

            #endregion
        }

        #endregion

        #region ToString

        /// <summary>
        /// Builds the report by appending one formatted line per qualifying entry. A report with no
        /// entries, or with none that qualify, returns string.Empty.
        /// </summary>
        public override string ToString()
        {
            string s = string.Empty;
            foreach( var kvp in this ) {
                MeterExpression entry = kvp.Value;
                // Null expressions are skipped before any cast, so a key with no expression adds
                // nothing.
                if( entry != null ) {
                    // Both checks must hold. Example: a reading of 12 with status Disabled is
                    // written, while a reading of 0 is skipped whatever its status. The casts
                    // assume every MeterExpression also implements IReading<decimal> and
                    // IDisplayRow.
                    if( ((IReading<decimal>)entry).Value > 0 && ((IDisplayRow)entry).Status == OidConstants.Enum.Disabled ) {
                        // Format 11980 gets the label as argument 0 and the decimal reading as
                        // argument 1; a key outside GetLabel's fifteen cases gets an empty label.
                        s += string.Format( StringTable.ReadString( 11980 ), MeterKeyLabels.GetLabel( kvp.Key ), ((IReading<decimal>)entry).Value );
                    }
                }
            }
            return s;
        }

        #endregion
    }

    #endregion
}

#endregion
