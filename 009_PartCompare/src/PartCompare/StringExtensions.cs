using System;
using System.Linq;
using System.Text;

namespace PartCompare
{
    /// <summary>
    /// String helpers used for display.
    /// </summary>
    public static class StringExtensions
    {
        /// <summary>
        /// Provides a new string with inserted spaces into a camel case string for more readable representation
        /// </summary>
        /// <param name="s">Camel case string</param>
        public static string CamelCaseToOrdinaryString(this string s)
        {
            // A null or empty string is returned unchanged.
            if (string.IsNullOrEmpty(s))
            {
                return s;
            }

            StringBuilder stringBuilder = new StringBuilder();

            foreach (char character in s)
            {
                // Only the first character is handled here, and since it always equals s[0] the
                // StartsWith test is always true, so no leading space is ever added.
                if (stringBuilder.Length == 0)
                {
                    if (char.IsUpper(character) && !s.StartsWith(character.ToString()))
                        stringBuilder.Append(' ');
                }
                // character is uppercase and last character isn't white space and last character is lowercase
                else if (char.IsUpper(character) && !char.IsWhiteSpace(stringBuilder.ToString().Last()) && char.IsLower(stringBuilder.ToString().Last()))
                {
                    stringBuilder.Append(' ');
                }

                stringBuilder.Append(character);
            }

            return stringBuilder.ToString();
        }
    }
}
