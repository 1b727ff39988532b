/*
 * Checks whether a text contains any of seven entries read from StringTable, after trimming and
 * upper-casing the text. The class holds no state, and only its static method does work.
 */
using System;

namespace App.Validation
{
    public class ContentChecker
    {
        public ContentChecker() {}

        #region Static Methods

        public static bool IsValidText(string manufacturer)
        {
            // A null argument throws at Trim. Whitespace-only input becomes empty and returns
            // false.
            string manuStr = manufacturer.Trim().ToUpper();

            if (!TextHelpers.IsBlank(manuStr))
            {
                // Table entries are compared exactly as read, so their letter case must match the
                // upper-cased input. The first substring hit returns true.
                if (manuStr.ToUpper().Contains(StringTable.ReadString(9907)) ||
                    manuStr.ToUpper().Contains(StringTable.ReadString(9924)) ||
                    manuStr.ToUpper().Contains(StringTable.ReadString(9941)) ||
                    manuStr.ToUpper().Contains(StringTable.ReadString(9958)) ||
                    manuStr.ToUpper().Contains(StringTable.ReadString(9975)) ||
                    manuStr.ToUpper().Contains(StringTable.ReadString(9992)) ||
                    manuStr.ToUpper().Contains(StringTable.ReadString(10009)))
                {
                    return true;
                }
            }

            return false;
        }

        #endregion Static Methods
    }
}
