/*
 * Returns an empty string unless both inputs are non-empty and the text matches a pattern from the
 * string table, ignoring case; otherwise it formats the cleaned name with the whole match
 * upper-cased.
 */
using System;
using System.Text.RegularExpressions;

namespace App.Validation
{
    public class MatchFormatter
    {
        public static string FormatMatch(string name, string text)
        {
            string result = string.Empty;
            if (TextHelpers.IsNullOrEmpty(name) || TextHelpers.IsNullOrEmpty(text))
            {
                return result;
            }

            Match match = Regex.Match(text, StringTable.ReadString(9449), RegexOptions.IgnoreCase);
            if (!match.Success || match.Groups.Count <= 0)
            {
                return result;
            }

            // Replace runs after ToUpper and compares exactly, so lowercase letters in the search
            // string can never match.
            name = name.Trim().ToUpper().Replace(StringTable.ReadString(2534), StringTable.ReadString(2537));
            result = string.Format(StringTable.ReadString(9478), name, match.Groups[0].Value.ToUpper());
            return result;
        }
    }
}
