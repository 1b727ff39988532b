using System;
using System.Linq;

namespace App.Validation
{
    public class ProductNameFilter
    {
        public ProductNameFilter()
        {
        }
        /// <summary>
        /// Returns true when the uppercased name contains table string 14752; the check doesn't
        /// depend on any instance state.
        /// </summary>
        public static bool IsProductNameMatch( string name )
        {
            if(TextHelpers.c550d3109cb281f907e960434e6d7b51a(name) == false)
            {
                return name.ToUpper().Contains(StringTable.ReadString(14752));
            }

            return false;
        }
    }
}
