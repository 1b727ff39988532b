/*
 * Static helpers for blank checks, control-character stripping, and merging, copying, renaming and
 * comparing dictionary entries. RemoveControlChars relies on IsBlank to return early. MergeInto
 * and RenameKey change the dictionary they are called on in place. ToKeyArray and DictionaryEquals
 * only read.
 */
using System;
using System.Linq;
using System.Collections.Generic;

namespace NetworkAddressing
{
    [Marker]
    public static class DataHelpers
    {
        /// <summary>
        /// Null is treated as an empty string, so null, empty and whitespace-only input all return
        /// true.
        /// </summary>
        [Marker]
        public static bool IsBlank(string s) { return (s ?? "").Trim().Length == 0; }

        #region "String Trimming"

        [Marker]
        public static string RemoveControlChars(string str)
        {
            // Blank input, including null, returns an empty string here, so the loop never sees
            // null.
            if (IsBlank(str)) return String.Empty;

            // Each kept character is appended by string concatenation, which creates a new string
            // per character.
            string result = string.Empty;
            int sLen = str.Length;

            for (int i = 0; i < sLen; i++)
            {
                char cChar = str[i];
                if (!(char.IsControl(cChar)|| (cChar == (char)65533))) result += cChar;
            }

            // The final Trim removes whitespace left at the ends once control characters are gone,
            // so " a\n" gives "a".
            return result.Trim();
        }

        #endregion

        #region "Dictionary Extensions"

        [Marker]
        public static void MergeInto<TKey, TValue>(
            this Dictionary<TKey, TValue> dictObj, IEnumerable<KeyValuePair<TKey, TValue>> dict_2 = null, bool replaceValues = false)
        {
            // A null source makes the merge a no-op.
            if (dict_2 == null) return;

            foreach (KeyValuePair<TKey, TValue> kvp in dict_2)
            {
                // Missing keys are always added. Existing keys are overwritten only when
                // replaceValues is true. If dict_2 repeats a key, the first copy is added and a
                // later one replaces it only under replaceValues.
                if (!dictObj.ContainsKey(kvp.Key))
                {
                    dictObj.Add(kvp.Key, kvp.Value);
                    continue;
                }

                if (replaceValues) dictObj[kvp.Key] = kvp.Value;
            }

        }

        [Marker]
        public static TKey[] ToKeyArray<TKey, TValue>(this Dictionary<TKey, TValue>.KeyCollection keyCollObj) 
        {
            // The array is sized to Count, and CopyTo fills it from index 0 in the collection's
            // enumeration order.
            TKey[] keysArray = new TKey[keyCollObj.Count];
            keyCollObj.CopyTo(keysArray, 0);
            return keysArray;
        }

        [Marker]
        public static bool RenameKey<TKey, TValue>(this IDictionary<TKey, TValue> dict, TKey s_key, TKey d_key)
        {
            // Proceeds only when the source key exists and the destination does not. The
            // non-short-circuit & evaluates both lookups. Renaming a key to itself returns false,
            // because the destination then already exists.
            if (!(dict.ContainsKey(s_key) & (!dict.ContainsKey(d_key)))) return false;

            TValue value = dict[s_key];
            dict.Remove(s_key);
            dict[d_key] = value;
            // Reports whether the destination key is present after the move.
            return dict.ContainsKey(d_key);
        }

        [Marker]
        public static bool DictionaryEquals<TKey, TValue>(
            this IDictionary<TKey, TValue> left, IDictionary<TKey, TValue> right)
        {
            // Check for null.
            if (right == null) return false;

            // Object reference equality means instance equality and implies content equality.
            if (object.ReferenceEquals(left, right)) return (true);

            // Check for different dictionary size.
            if (left.Count != right.Count) return false;

            // Use the default equality comparer for the value since we can't use (==).
            EqualityComparer<TValue> valueComparer = EqualityComparer<TValue>.Default;

            //Check content equality. For each left item, find matching right item by key and compare them.
            foreach (KeyValuePair<TKey, TValue> kvpLeft in left)
            {
                // Equal counts plus every left key being found in right with an equal value means
                // both hold the same pairs. Key lookup uses right's own key comparer.
                TValue s_val;
                if (!right.TryGetValue(kvpLeft.Key, out s_val)) // Key matching
                    return false;

                if (!valueComparer.Equals(kvpLeft.Value, s_val)) // value matching
                    return false;
            }

            // If all keys and values match then its a match.
            return true;
        }

        #endregion
    }
}
