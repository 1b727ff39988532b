namespace App.Validation
{
    internal static class TextHelpers
    {
        internal static bool IsNullOrEmpty(string value)
        {
            return string.IsNullOrEmpty(value);
        }

        /// <summary>
        /// Null, empty or only white space.
        /// </summary>
        internal static bool IsBlank(string value)
        {
            return string.IsNullOrWhiteSpace(value);
        }

        /// <summary>
        /// The check the classifiers reject their input with: true for blank text.
        /// </summary>
        internal static bool c550d3109cb281f907e960434e6d7b51a(string value)
        {
            return IsBlank(value);
        }
    }
}
