/*
 * Parses dotted version strings into uint arrays and formats arrays back into dotted text. It also
 * provides a null-or-empty check for string lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace NetworkAddressing
{
    public class VersionHelper
    {
        public static bool IsListEmpty(List<string> list)
        {
            if (list != null) return (list.Count == 0);

            return true;
        }

        public static uint[] ParseVersion(string s)
        {
            // Spaces and dots are trimmed from both ends first, so " 1.2. " becomes "1.2".
            string s_prepared = s?.Trim(' ').Trim('.');

            if ((s_prepared == null) || (s_prepared.Length <= 0)) return null;

            // A pattern read from the string table gates parsing; input it rejects yields null.
            Match versionMatch = Regex.Match(s_prepared, ResourceStrings.ReadString(1));
            if (!versionMatch.Success) return null;

            string[] parts = s_prepared.Split('.');
            List<uint> numbers = new List<uint>();
            // Each part the pattern accepts must fit a uint, or Convert.ToUInt32 throws.
            foreach (string arg in parts)
                numbers.Add(Convert.ToUInt32(arg));

            return numbers.ToArray();
        }

        public static string FormatVersion(uint[] iArray)
        {
            StringBuilder sb = new StringBuilder();
            // A null array gives a fixed table string, and an empty array gives an empty string.
            // {1,2,3} gives "1.2.3".
            if (iArray == null) sb.Append(ResourceStrings.ReadString(40));
            else
            {
                for (int i = 0; i < iArray.Length; i++)
                {
                    if (i > 0) sb.Append('.');
                    sb.Append(iArray[i].ToString());
                }
            }

            return sb.ToString();
        }

    }
}
