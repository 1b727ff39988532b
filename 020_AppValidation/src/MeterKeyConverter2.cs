/*
 * Maps meter-key text to MeterKey enum values, and MeterKey values to display labels, through two
 * independent static switch tables. ParseMeterKey normalizes its input, hashes it with
 * HashHelper.ComputeHash and looks the hash up among fixed constants, falling back to
 * MeterKey.NotSet. GetMeterKeyLabel switches directly on the enum and falls back to an empty
 * string. The two methods share no state and need no particular call order. They are not exact
 * inverses: several keys have a label but no parse case, and the parse side maps more than one
 * string to some keys.
 */
#region Using Directives

using System;

using DalmeBex.DCA.Common.ScanData;

#endregion

namespace App.Validation
{
    /*** TYPE INFORMATION ***
    *
    *	NAME: 
    *		MeterKeyConverter2
    *		
    *	SUMMARY:
    *		Allows enum to string parsing and vise versa
    *	
    *	TYPE: 
    *		Class
    *		
    *	INHERITANCE: 
    *		None
    *		
    */

    public class MeterKeyConverter2
    {
        /*** FUNCTION INFORMATION ***
         *
         *	NAME:	
         *		ParseMeterKey
         *	
         *	SUMMARY:
         *		Parses a string to an enum meter key value
         *	
         *	ARGUMENTS:
         *		(String sMeterKey) meter key
         *	
         *	RETURN:
         *		MeterKey
         */

        public static MeterKey ParseMeterKey(string sMeterKey)
        {
            // Get rid of spaces
            sMeterKey = sMeterKey.Replace(" ", "_").Trim().ToUpper();

            // Set up return variable
            MeterKey enReturn = MeterKey.NotSet;

            // Spaces become underscores before Trim runs, so Trim only strips other whitespace
            // such as tabs or line breaks. An input of " S Life " is therefore hashed as
            // "_S_LIFE_", not "S_LIFE". A null argument throws NullReferenceException at the
            // Replace call, and ToUpper follows the current culture. Matching is on the hash value
            // alone and the normalized string is never compared itself, so accepting a new name
            // means adding its hash as a new case.
            switch (HashHelper.ComputeHash(sMeterKey))
            {
                // The cases are listed in ascending hash order. C# rejects a repeated case value,
                // so each hash can appear only once even when it maps to a key that is already
                // listed.
                case 210932136:     enReturn = MeterKey.MflColourReportDuplexMeter;         break;
                case 237979463:     enReturn = MeterKey.SLifeDuplex;                        break;
                case 244165692:     enReturn = MeterKey.SLife;                              break;
                case 388541082:     enReturn = MeterKey.MflLocReportDuplexMeter;            break;
                case 545332891:     enReturn = MeterKey.SLifeScan;                          break;
                // 566960277 is a second hash for MflColourReportDuplexMeter, which 210932136 above
                // already produces, so two different normalized strings parse to that key. SLife,
                // SLifeDuplex, SLifeScan, ImpressionCounter, G3Scanned, HalfSheetRequest,
                // TotalLargePrints, MflTonerMeter, TotalMonoCopies, TotalLargeMediaPrints,
                // TotalStdPrints and SourceScans are each reached the same way, from two hashes.
                case 566960277:     enReturn = MeterKey.MflColourReportDuplexMeter;         break;
                case 678221283:     enReturn = MeterKey.SLife;                              break;
                case 746446672:     enReturn = MeterKey.MflLocReportLargeMediaMeter;        break;
                case 1007238696:    enReturn = MeterKey.TotalLargeMediaPrints;              break;
                case 1019639931:    enReturn = MeterKey.TotalColourCopies;                  break;
                case 1185024957:    enReturn = MeterKey.SMaint;                             break;
                case 1263073983:    enReturn = MeterKey.ImpressionCounter;                  break;
                case 1378960434:    enReturn = MeterKey.EmailOutboundForColorCopiesMeter;   break;
                case 1518160171:    enReturn = MeterKey.EmailOutboundForBlackAndWhiteCopiesMeter;   break;
                case 1837625217:    enReturn = MeterKey.MflColourReportLargeMediaMeter;     break;
                case 1850640761:    enReturn = MeterKey.G3Scanned;                          break;
                case 1904748920:    enReturn = MeterKey.VolumeCopiedSheets;                 break;
                case 1982495214:    enReturn = MeterKey.VolumeMonochromeA3;                 break;
                // 2174350417 is the first constant above int.MaxValue (2147483647). It and the
                // larger constants below compile only because ComputeHash returns a type wide
                // enough to hold them.
                case 2174350417:    enReturn = MeterKey.VolumePrintedSheets;                break;
                case 2218042796:    enReturn = MeterKey.TotalMonoStd;                       break;
                case 2241457756:    enReturn = MeterKey.HalfSheetRequest;                   break;
                case 2373559710:    enReturn = MeterKey.TotalLargePrints;                   break;
                case 2410938755:    enReturn = MeterKey.MflTonerMeter;                      break;
                case 2455424291:    enReturn = MeterKey.TotalMonoPrints;                    break;
                case 2480925854:    enReturn = MeterKey.TotalMonoCopies;                    break;
                case 2532872505:    enReturn = MeterKey.HalfSheetRequest;                   break;
                case 2549371735:    enReturn = MeterKey.PagesRendered;                      break;
                case 2728729596:    enReturn = MeterKey.DotMatrix;                          break;
                case 2948961122:    enReturn = MeterKey.ImpressionCounter;                  break;
                case 2952189149:    enReturn = MeterKey.SourceScans;                        break;
                case 3076973182:    enReturn = MeterKey.SLifeScan;                          break;
                case 3113775766:    enReturn = MeterKey.G3Scanned;                          break;
                case 3248625194:    enReturn = MeterKey.TotalPrinted;                       break;
                case 3307070817:    enReturn = MeterKey.MflTonerReport3ModgMeter;           break;
                case 3360603689:    enReturn = MeterKey.TotalStdPrints;                     break;
                case 3410838788:    enReturn = MeterKey.TotalStdPrints;                     break;
                case 3603256716:    enReturn = MeterKey.SLifeDuplex;                        break;
                case 3675365627:    enReturn = MeterKey.TotalLargePrints;                   break;
                case 3875460989:    enReturn = MeterKey.TotalMonoCopies;                    break;
                case 3946536995:    enReturn = MeterKey.SCycleColour;                       break;
                case 3965124380:    enReturn = MeterKey.MflTonerMeter;                      break;
                case 4014182489:    enReturn = MeterKey.TotalLargeMediaPrints;              break;
                case 4015314642:    enReturn = MeterKey.TotalA3Scans;                       break;
                case 4068953336:    enReturn = MeterKey.SourceScans;                        break;
            }

            // MeterKey.NotSet comes back when no case matched, so callers must treat NotSet as an
            // unrecognised name rather than expect an exception. Keys that have only a label, such
            // as FaxesSent, are never returned here.
            return enReturn;
        }

        /*** FUNCTION INFORMATION ***
         *
         *	NAME:	
         *		GetMeterKeyLabel
         *	
         *	SUMMARY:
         *		Parses an enumerated meter key value to a string
         *	
         *	ARGUMENTS:
         *		(MeterKey enMeterKey) meter key
         *	
         *	RETURN:
         *		string
         */

        public static string GetMeterKeyLabel(MeterKey enMeterKey)
        {
            // string.Empty is the fallback for any key without a case below, which includes
            // MeterKey.NotSet. A key that failed to parse therefore yields an empty label rather
            // than an exception.
            string sReturn = string.Empty;

            // Switches on the enum directly, without hashing, so this table is independent of
            // ParseMeterKey's table. Adding a key to one method does not add it to the other.
            switch (enMeterKey)
            {
                case MeterKey.MflColourReportDuplexMeter:       sReturn = "MFL Colour: Report / Duplex meter";      break;
                case MeterKey.SLifeDuplex:                      sReturn = "S Life Duplex";                          break;
                case MeterKey.SLife:                            sReturn = "S Life";                                 break;
                case MeterKey.MflLocReportDuplexMeter:          sReturn = "MFL Loc: Report / Duplex meter";         break;
                case MeterKey.SLifeScan:                        sReturn = "S Life: Scan";                           break;
                // MflTotalReportDuplexMeter and SCycleBlackAndWhite have a label but no hash case
                // in ParseMeterKey. So do PageCyclePrint, TotalCopies, FaxesReceived, FaxesSent,
                // MeterDiffScannerPage, NonBillable and several totals further down. These keys
                // can be displayed but never parsed from text.
                case MeterKey.MflTotalReportDuplexMeter:        sReturn = "MFL Total: Report / Duplex meter";       break;
                case MeterKey.SCycleBlackAndWhite:              sReturn = "S Cycle, Black And White";               break;
                case MeterKey.MflLocReportLargeMediaMeter:      sReturn = "MFL Loc: Report / Large Media meter";    break;
                case MeterKey.TotalLargeMediaPrints:            sReturn = "Total Large-Media Prints";               break;
                case MeterKey.TotalColourCopies:                sReturn = "Total Colour Copies";                    break;
                case MeterKey.SMaint:                           sReturn = "S Maint";                                break;
                // ImpressionCounter's label is upper-case with an underscore, the form that
                // ParseMeterKey's normalization produces, whereas the other labels are mixed-case
                // with spaces. Passing a label such as "S Life" back into ParseMeterKey hashes
                // "S_LIFE".
                case MeterKey.ImpressionCounter:                sReturn = "TOT_IMPRESSION";                         break;
                case MeterKey.EmailOutboundForColorCopiesMeter: sReturn = "E-mail Outbound for Color Copies meter"; break;
                case MeterKey.EmailOutboundForBlackAndWhiteCopiesMeter: sReturn = "E-mail Outbound for Black and White Copies meter"; break;
                case MeterKey.MflColourReportLargeMediaMeter:   sReturn = "MFL Colour: Report / Large Media meter"; break;
                case MeterKey.G3Scanned:                        sReturn = "G3 Scanned";                             break;
                case MeterKey.VolumeCopiedSheets:               sReturn = "Volume Copied Sheets";                   break;
                case MeterKey.VolumePrintedSheets:              sReturn = "Volume Printed Sheets";                  break;
                case MeterKey.TotalMonoStd:                     sReturn = "Total Mono Std";                         break;
                case MeterKey.HalfSheetRequest:                 sReturn = "Half Sheet Request";                     break;
                case MeterKey.TotalLargePrints:                 sReturn = "Total Large Prints";                     break;
                case MeterKey.MflTonerMeter:                    sReturn = "MFL Toner Meter";                        break;
                case MeterKey.TotalMonoPrints:                  sReturn = "Total Mono Prints";                      break;
                case MeterKey.TotalMonoCopies:                  sReturn = "Total Mono Copies";                      break;
                case MeterKey.VolumeMonochromeA3:               sReturn = "Volume Monochrome A3";                   break;
                case MeterKey.PagesRendered:                    sReturn = "Pages Rendered";                         break;
                case MeterKey.DotMatrix:                        sReturn = "Dot Matrix";                             break;
                case MeterKey.PageCyclePrint:                   sReturn = "Page Cycle Print";                       break;
                case MeterKey.SourceScans:                      sReturn = "Source Scans";                           break;
                case MeterKey.TotalCopies:                      sReturn = "Total Copies";                           break;
                case MeterKey.FaxesReceived:                    sReturn = "Faxes Received";                         break;
                case MeterKey.TotalPrinted:                     sReturn = "Total Printed";                          break;
                case MeterKey.MflTonerReport3ModgMeter:         sReturn = "MFL Toner Report / 3mdg meter";          break;
                case MeterKey.TotalStdPrints:                   sReturn = "Total Std Prints";                       break;
                case MeterKey.FaxesSent:                        sReturn = "Faxes Sent";                             break;
                case MeterKey.MeterDiffScannerPage:             sReturn = "Meter Diff: Scanner Page";               break;
                case MeterKey.TotalStdCopies:                   sReturn = "Total Std Copies";                       break;
                case MeterKey.NonBillable:                      sReturn = "Non-Billable";                           break;
                case MeterKey.SCycleColour:                     sReturn = "S Cycle Colour";                         break;
                case MeterKey.MflColourReportA3Meter:           sReturn = "MFL Colour: Report / A3 meter";          break;
                case MeterKey.TotalMonoEquivalentPrints:        sReturn = "Total Mono Equivalent Prints";           break;
                case MeterKey.TotalA3Scans:                     sReturn = "Total A3 Scans";                         break;
                case MeterKey.TotalLargeCopies:                 sReturn = "Total Large Copies";                     break;
                case MeterKey.TotalColourPrints:                sReturn = "Total Colour Prints";                    break;
                case MeterKey.TotalScans:                       sReturn = "Total Scans";                            break;
                case MeterKey.TotalFaxes:                       sReturn = "Total Faxes";                            break;
                // TotalDuplex is the last labelled key. Any further enum value needs its own case
                // here, and to be parseable it also needs a hash case in ParseMeterKey.
                case MeterKey.TotalDuplex:                      sReturn = "Total Duplex";                           break;
            }

            // sReturn starts as string.Empty and is only ever assigned string literals, so this
            // method never returns null.
            return sReturn;
        }

    }
}
