/*
 * Lists command codes as explicit integer values, consecutive within each group, with each group
 * starting at a separate base.
 */
namespace Interop
{
    public enum CommandCode
    {
        Group1Item1 = 1024,
        Group1Item2 = 1025,
        Group1Item3 = 1026,
        /// <summary>
        /// Starts 64 above Group1; each later group starts 16 above the one before.
        /// </summary>
        Group2Item1 = 1088,
        Group2Item2 = 1089,
        Group2Item3 = 1090,
        Group3Item1 = 1104,
        Group3Item2 = 1105,
        Group4Item1 = 1120,
        Group5Item1 = 1136,
        Group6Item1 = 1152,
        Group7Item1 = 1168
    }
}
