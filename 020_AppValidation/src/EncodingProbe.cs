using System.Text;

namespace App.Validation
{
    /// <summary>
    /// Stands for the system's default code page: Equals tells whether an encoding is that one.
    /// </summary>
    internal class EncodingProbe
    {
        public override bool Equals(object obj)
        {
            Encoding encoding = obj as Encoding;
            return encoding != null && encoding.CodePage == Encoding.Default.CodePage;
        }

        public override int GetHashCode()
        {
            return Encoding.Default.CodePage;
        }
    }
}
