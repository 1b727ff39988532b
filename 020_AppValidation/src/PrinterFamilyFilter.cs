using System;
using System.Linq;

namespace App.Validation
{
    public class PrinterFamilyFilter
    {
        /// <summary>
        /// Returns true when the uppercased name contains table string 15255, and false otherwise.
        /// </summary>
        public static bool IsFamilyNameMatch( string name )
        {
            if(TextHelpers.c550d3109cb281f907e960434e6d7b51a(name) == false)
            {
                return name.ToUpper().Contains(StringTable.ReadString(15255));
            }

            return false;
        }
    }
}
