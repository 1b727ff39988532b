/*
 * Classifies a model string into three keyword groups by testing its uppercased form for fixed
 * table strings. The three groups hold six, nine and two strings. String 15335 appears in both the
 * primary and secondary lists, so one model can satisfy both. The groups are independent, so
 * callers decide precedence.
 */
using System;
using System.Linq;

namespace App.Validation
{
    public class ModelKeywordClassifier
    {
        public static bool HasPrimaryKeyword( string model )
        {
            if(TextHelpers.c550d3109cb281f907e960434e6d7b51a(model) == true)
            {
                return false;
            }

            // ToUpper uses the current culture, so substring tests run on that culture's uppercase
            // form of the model.
            model = model.ToUpper();

            // True if any one of the six primary strings occurs anywhere in the model.
            return (model.Contains(StringTable.ReadString(15286)) || model.Contains(StringTable.ReadString(15303)) ||
                model.Contains(StringTable.ReadString(15320)) || model.Contains(StringTable.ReadString(15335)) ||
                model.Contains(StringTable.ReadString(15350)) || model.Contains(StringTable.ReadString(15365)));
        }

        public static bool HasSecondaryKeyword( string model)
        {
            if(TextHelpers.c550d3109cb281f907e960434e6d7b51a(model) == true)
            {
                return false;
            }

            model = model.ToUpper();

            // Nine strings, including 15335, which is shared with the primary check.
            return (model.Contains(StringTable.ReadString(15380)) || model.Contains(StringTable.ReadString(15335)) || model.Contains(StringTable.ReadString(15395)) || model.Contains(StringTable.ReadString(15410)) ||
                model.Contains(StringTable.ReadString(15425)) || model.Contains(StringTable.ReadString(15440)) || model.Contains(StringTable.ReadString(15455)) || model.Contains(StringTable.ReadString(15472)) ||
                model.Contains(StringTable.ReadString(15489)));
        }

        public static bool HasTertiaryKeyword( string model )
        {
            if(TextHelpers.c550d3109cb281f907e960434e6d7b51a(model) == true)
            {
                return false;
            }

            model = model.ToUpper();

            // Only two strings qualify as tertiary.
            return (model.Contains(StringTable.ReadString(15506)) || model.Contains(StringTable.ReadString(15523)));
        }
    }
}
