/*
 * Strips every '0' and '.' character while other digits stay, so "10.50" becomes "15".
 */
namespace PartCompare.Utils
{
    public static class StringHelper
    {
        public static string RemoveDigits(this string s)
        {
            return s.Replace("0", string.Empty).Replace(".", string.Empty);
        }
    }
}
