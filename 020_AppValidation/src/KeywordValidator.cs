/*
 * Tests text against fixed term lists. Each of four static methods upper-cases its input and
 * returns true as soon as the input contains any string that StringTable.ReadString yields for a
 * hard-coded list of ids. Null-or-empty input, or no hit, gives false. The methods share no state
 * and can be called in any order, and some ids are checked by both the secondary and the
 * quaternary lists. A second internal class holds dotted object identifier strings under the
 * 1.3.6.1.4.1 private enterprise arc as compile-time constants.
 */
#region Namespaces

using System;
using System.Linq;

#endregion Namespaces

namespace App.Validation
{
    /// <summary>
    /// Stateless: every method is static, so callers use the class name and never need an instance.
    /// </summary>
    public class KeywordValidator
    {
        /// <summary>
        /// Returns true when the upper-cased input contains any of three table terms, ids 11997,
        /// 12008 and 12029. The || chain short-circuits, so lookups stop at the first hit. When
        /// nothing matches, all three strings are read on every call, since nothing here caches
        /// them.
        /// </summary>
        public static bool MatchesPrimaryTerms(string value)
        {
            // The guard runs before ToUpper so that null never reaches it. Null and empty both
            // give false rather than an exception, so a blank field never counts as a match.
            if (TextHelpers.IsNullOrEmpty(value))
                return false;

            // Parameterless ToUpper uses the current culture, while Contains compares ordinally
            // and case-sensitively. A term therefore matches only if its table text appears
            // exactly in the upper-cased input. Reassigning the parameter changes only this local
            // copy, not the caller's string.
            value = value.ToUpper();
            if (value.Contains(StringTable.ReadString(11997))
                    ||
                    value.Contains(StringTable.ReadString(12008))
                    ||
                    value.Contains(StringTable.ReadString(12029)))
                return true;

            return false;
        }


        /// <summary>
        /// Same pattern over 27 ids. Ids 12262, 12273, 12284, 12295 and 12374 also appear in
        /// MatchesQuaternaryTerms, so an input containing one of those terms makes both methods
        /// return true.
        /// </summary>
        public static bool MatchesSecondaryTerms(string value)
        {
            // Same null-or-empty guard as MatchesPrimaryTerms; it must stay ahead of ToUpper.
            if (TextHelpers.IsNullOrEmpty(value))
                return false;

            value = value.ToUpper();
            // The order of ids affects only how many lookups run before a hit, not the result,
            // since any single containment returns true. Example: if the term for 12059 is
            // present, only 12050 and 12059 are read and the remaining 25 are skipped.
            if (value.Contains(StringTable.ReadString(12050))
                        ||
                    value.Contains(StringTable.ReadString(12059))
                        ||
                    value.Contains(StringTable.ReadString(12068))
                        ||
                    value.Contains(StringTable.ReadString(12077))
                        ||
                    value.Contains(StringTable.ReadString(12086))
                        ||
                    value.Contains(StringTable.ReadString(12095))
                        ||
                    value.Contains(StringTable.ReadString(12104))
                        ||
                    value.Contains(StringTable.ReadString(12113))
                        ||
                    value.Contains(StringTable.ReadString(12122))
                        ||
                    value.Contains(StringTable.ReadString(12135))
                        ||
                    value.Contains(StringTable.ReadString(12156))
                        ||
                    value.Contains(StringTable.ReadString(12177))
                        ||
                    value.Contains(StringTable.ReadString(12190))
                        ||
                    value.Contains(StringTable.ReadString(12201))
                        ||
                    value.Contains(StringTable.ReadString(12212))
                        ||
                    value.Contains(StringTable.ReadString(12223))
                        ||
                    value.Contains(StringTable.ReadString(12234))
                        ||
                    value.Contains(StringTable.ReadString(12245))
                        ||
                    value.Contains(StringTable.ReadString(12262))
                        ||
                    value.Contains(StringTable.ReadString(12273))
                        ||
                    value.Contains(StringTable.ReadString(12284))
                        ||
                    value.Contains(StringTable.ReadString(12295))
                        ||
                    value.Contains(StringTable.ReadString(12306))
                        ||
                    value.Contains(StringTable.ReadString(12321))
                        ||
                    value.Contains(StringTable.ReadString(12340))
                        ||
                    value.Contains(StringTable.ReadString(12355))
                        ||
                    value.Contains(StringTable.ReadString(12374))
                        )
                return true;

            return false;
        }

        /// <summary>
        /// Same pattern over 15 ids, none of which occurs in the other three lists in this class.
        /// </summary>
        public static bool MatchesTertiaryTerms(string value)
        {
            if (TextHelpers.IsNullOrEmpty(value))
                return false;

            // Each method upper-cases on its own, so each works when a caller passes the raw
            // string to it directly.
            value = value.ToUpper();
            if (value.Contains(StringTable.ReadString(12393))
                        ||
                    value.Contains(StringTable.ReadString(12404))
                        ||
                    value.Contains(StringTable.ReadString(12415))
                        ||
                    value.Contains(StringTable.ReadString(12426))
                        ||
                    value.Contains(StringTable.ReadString(12437))
                        ||
                    value.Contains(StringTable.ReadString(12446))
                        ||
                    value.Contains(StringTable.ReadString(12455))
                        ||
                    value.Contains(StringTable.ReadString(12464))
                        ||
                    value.Contains(StringTable.ReadString(12473))
                        ||
                    value.Contains(StringTable.ReadString(12486))
                        ||
                    value.Contains(StringTable.ReadString(12499))
                        ||
                    value.Contains(StringTable.ReadString(12512))
                        ||
                    value.Contains(StringTable.ReadString(12525))
                        ||
                    value.Contains(StringTable.ReadString(12542))
                        ||
                    value.Contains(StringTable.ReadString(12557))
                    )
                return true;

            return false;
        }

        /// <summary>
        /// Largest list, with 37 ids. It mixes ids of its own with five taken from
        /// MatchesSecondaryTerms, so it is neither a superset nor a subset of that list. Editing a
        /// shared id here does not change the secondary check.
        /// </summary>
        public static bool MatchesQuaternaryTerms(string value)
        {
            if (TextHelpers.IsNullOrEmpty(value))
                return false;

            value = value.ToUpper();
            // Containment is tested in the order written, so on a hit in the first eighteen ids
            // the shared secondary ids further down are never read.
            if (value.Contains(StringTable.ReadString(12572))
                        ||
                    value.Contains(StringTable.ReadString(12585))
                        ||
                    value.Contains(StringTable.ReadString(12598))
                        ||
                    value.Contains(StringTable.ReadString(12611))
                        ||
                    value.Contains(StringTable.ReadString(12624))
                        ||
                    value.Contains(StringTable.ReadString(12637))
                        ||
                    value.Contains(StringTable.ReadString(12650))
                        ||
                    value.Contains(StringTable.ReadString(12663))
                        ||
                    value.Contains(StringTable.ReadString(12676))
                        ||
                    value.Contains(StringTable.ReadString(12689))
                        ||
                    value.Contains(StringTable.ReadString(12702))
                        ||
                    value.Contains(StringTable.ReadString(12715))
                        ||
                    value.Contains(StringTable.ReadString(12728))
                        ||
                    value.Contains(StringTable.ReadString(12741))
                        ||
                    value.Contains(StringTable.ReadString(12754))
                        ||
                    value.Contains(StringTable.ReadString(12767))
                        ||
                    value.Contains(StringTable.ReadString(12780))
                        ||
                    value.Contains(StringTable.ReadString(12793))
                        ||
                    value.Contains(StringTable.ReadString(12262))
                        ||
                    value.Contains(StringTable.ReadString(12273))
                        ||
                    value.Contains(StringTable.ReadString(12806))
                        ||
                    value.Contains(StringTable.ReadString(12284))
                        ||
                    value.Contains(StringTable.ReadString(12295))
                        ||
                    value.Contains(StringTable.ReadString(12817))
                        ||
                    value.Contains(StringTable.ReadString(12828))
                        ||
                    value.Contains(StringTable.ReadString(12839))
                        ||
                    value.Contains(StringTable.ReadString(12850))
                        ||
                    value.Contains(StringTable.ReadString(12861))
                        ||
                    value.Contains(StringTable.ReadString(12874))
                        ||
                    value.Contains(StringTable.ReadString(12893))
                        ||
                    value.Contains(StringTable.ReadString(12912))
                        ||
                    value.Contains(StringTable.ReadString(12931))
                        ||
                    value.Contains(StringTable.ReadString(12374))
                        ||
                    value.Contains(StringTable.ReadString(12950))
                        ||
                    value.Contains(StringTable.ReadString(12965))
                        ||
                    value.Contains(StringTable.ReadString(12980))
                        ||
                    value.Contains(StringTable.ReadString(12995))
                    )
                return true;

            return false;
        }

    }

#pragma warning disable

    /// <summary>
    /// Holds object identifier strings as const fields. Each value is compiled into the code that
    /// reads it, so changing one needs those users rebuilt. Every value starts with
    /// 1.3.6.1.4.1.2001.1.1.1.1, and the names describe the arcs after that shared prefix.
    /// </summary>
    internal class OidConstants2
    {
        /// <summary>
        /// Unlike the two ids that follow, this one ends in .2 rather than .0.
        /// </summary>
        internal const string Branch40Id = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.40.2";

        /// <summary>
        /// The trailing .0 follows the SNMP convention for the single instance of a scalar object;
        /// Branch130Id below has the same form.
        /// </summary>
        internal const string Branch140Id = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.140.0";

        internal const string Branch130Id = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.130.0";

        /// <summary>
        /// Column9 and Column10 stop at the column arc under entry .1, while Column11 and Column12
        /// carry one more .1 arc after the column number.
        /// </summary>
        internal const string Table170Column9Id = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.170.1.9";

        internal const string Table170Column10Id = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.170.1.10";

        internal const string Table170Column11Id = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.170.1.11.1";

        internal const string Table170Column12Id = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.170.1.12.1";

        /// <summary>
        /// Root100Id is a dotted prefix of each of the six ids below it, so an id in that subtree
        /// begins with this string followed by a dot.
        /// </summary>
        internal const string Root100Id = "1.3.6.1.4.1.2001.1.1.1.1.100";

        /// <summary>
        /// The table 3 and table 4 ids end at the column arc under entry .1.1, with no instance
        /// suffix.
        /// </summary>
        internal const string Root100Table3Column7Id = "1.3.6.1.4.1.2001.1.1.1.1.100.3.1.1.7";

        internal const string Root100Table3Column11Id = "1.3.6.1.4.1.2001.1.1.1.1.100.3.1.1.11";

        internal const string Root100Table4Column7Id = "1.3.6.1.4.1.2001.1.1.1.1.100.4.1.1.7";

        /// <summary>
        /// The Scalar ids add a final .1 after the column arc, the same shape as Table170Column11Id
        /// and Table170Column12Id.
        /// </summary>
        internal const string Root100Table5Column7ScalarId = "1.3.6.1.4.1.2001.1.1.1.1.100.5.1.1.7.1";

        internal const string Root100Table6Column7ScalarId = "1.3.6.1.4.1.2001.1.1.1.1.100.6.1.1.7.1";

        /// <summary>
        /// Tables 5, 6 and 8 use column 7 with the same suffix, so these three ids differ only in
        /// the table arc after .100.
        /// </summary>
        internal const string Root100Table8Column7ScalarId = "1.3.6.1.4.1.2001.1.1.1.1.100.8.1.1.7.1";
    }
}
