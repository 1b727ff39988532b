/*
 * Searches the local machine registry for a subkey whose identifying value equals a given string,
 * and returns another named value from that subkey. The starting key path is chosen by process
 * bitness. The search is depth-first and returns the first result found. A subkey that has values
 * but does not match is skipped with all of its children. A subkey with no values, or a match that
 * lacks the wanted value, is searched further through its children.
 */
using System;
using Microsoft.Win32;

namespace App
{
    public class RegistryLookup
    {
        public static string FindRegistryValue(string matchValue, string valueName)
        {
            // IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one, so each process kind
            // reads its own path.
            string keyPath = IntPtr.Size == 8
                ? StringTable.ReadString(1982)
                : StringTable.ReadString(1859);
            return SearchSubKeys(
                Registry.LocalMachine.OpenSubKey(keyPath), StringTable.ReadString(2112),
                matchValue, valueName);
        }

        private static string SearchSubKeys(RegistryKey parentKey, string matchValueName,
            string matchValue, string valueName)
        {
            foreach (string subKeyName in parentKey.GetSubKeyNames())
            {
                using (RegistryKey subKey = parentKey.OpenSubKey(subKeyName))
                {
                    if (subKey == null)
                    {
                        continue;
                    }

                    string result = null;

                    // Keys with no values skip the comparison and can only contribute through
                    // their descendants.
                    if (subKey.ValueCount > 0)
                    {
                        object value = subKey.GetValue(matchValueName);

                        if (value == null || value.ToString() != matchValue)
                        {
                            continue;
                        }

                        // Stays null if the matching subkey lacks valueName, since GetValue returns
                        // null there.
                        result = subKey.GetValue(valueName)?.ToString();
                    }

                    // Recursion runs only when this key gave no answer, so a match higher in the
                    // tree wins over one nested below it.
                    if (result == null)
                    {
                        if (subKey.SubKeyCount > 0)
                        {
                            result = SearchSubKeys(subKey, matchValueName, matchValue,
                                valueName);
                        }
                    }

                    if (result == null)
                    {
                        continue;
                    }

                    return result;
                }
            }

            return null;
        }
    }
}
