using System;
using System.Text;

namespace Meteonorm7.Helpers.Misc
{
    public static class Strings
    {
        /// <summary>
        /// SHA-256 of the UTF-8 bytes of the text, as lower-case hex
        /// </summary>
        public static string Hash(string text)
        {
            return Hasher.Calculate(Encoding.UTF8.GetBytes(text));
        }

        /// <summary>
        /// The first length characters of the text, or the whole text when it is shorter
        /// </summary>
        public static string Truncate(this string text, int length)
        {
            if (text == null || text.Length <= length)
            {
                return text;
            }
            return text.Substring(0, Math.Max(0, length));
        }

        /// <summary>
        /// The text with characters that cannot stand in file names, dots, commas and blanks replaced by '_'
        /// </summary>
        public static string SanitizeString(this string text)
        {
            return Files.SanitizeString(text);
        }
    }
}
