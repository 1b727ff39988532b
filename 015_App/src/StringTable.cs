namespace App
{
    /// <summary>
    /// The string table this part reads is absent from the project and is not rebuilt; every
    /// string reads as empty.
    /// </summary>
    internal class StringTable
    {
        internal static string ReadString(int offset)
        {
            return string.Empty;
        }
    }
}
