/*
 * Defines twenty-one setting codes numbered 0 to 20, each value equal to its position.
 */
using DalmeBex.Common;

namespace App
{
    /// <summary>
    /// Explicit values keep each number fixed even if members are reordered or inserted.
    /// </summary>
    public enum SettingCode
    {
        Setting0 = 0,
        Setting1 = 1,
        Setting2 = 2,
        Setting3 = 3,
        Setting4 = 4,
        Setting5 = 5,
        Setting6 = 6,
        Setting7 = 7,
        Setting8 = 8,
        Setting9 = 9,
        Setting10 = 10,
        Setting11 = 11,
        Setting12 = 12,
        Setting13 = 13,
        Setting14 = 14,
        Setting15 = 15,
        Setting16 = 16,
        Setting17 = 17,
        Setting18 = 18,
        Setting19 = 19,
        Setting20 = 20
    }
}
