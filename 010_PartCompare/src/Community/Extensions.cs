/*
 * Extension helpers: one formats a Guid for registry key names, and the others turn strings into
 * bool, Guid, int or enum values, falling back to a default the caller supplies instead of
 * throwing.
 */
using System;

namespace PartCompare.Community
{
    internal static class GuidExtensions
    {
        /// <summary>
        /// Format "B" gives the hyphenated hex digits inside braces, the form AddIn uses for the
        /// CLSID, category and environment key names.
        /// </summary>
        public static string ToRegistryString(this Guid guid)
        {
            return guid.ToString("B");
        }
    }

    internal static class StringExtensions
    {
        /// <summary>
        /// Null or unparsable input returns defaultValue; for example "True" gives true, while
        /// "yes" gives defaultValue.
        /// </summary>
        public static bool Parse(this string value, bool defaultValue)
        {
            if (value != null)
            {
                bool result = defaultValue;

                if (bool.TryParse(value, out result))
                {
                    return result;
                }
            }

            return defaultValue;
        }

        public static Guid Parse(this string value, Guid defaultValue)
        {
            if (value != null)
            {
                Guid result = defaultValue;

                if (Guid.TryParse(value, out result))
                {
                    return result;
                }
            }

            return defaultValue;
        }

        public static int Parse(this string value, int defaultValue)
        {
            if (value != null)
            {
                int result = defaultValue;

                if (int.TryParse(value, out result))
                {
                    return result;
                }
            }

            return defaultValue;
        }

        /// <summary>
        /// Enum.TryParse also accepts numeric strings, so "7" yields (T)7 even when no member has
        /// that value. Name matching is case-sensitive here.
        /// </summary>
        public static T ParseEnum<T>(this string value, T defaultValue) where T: struct, IConvertible
        {
            if (value != null)
            {
                T result = defaultValue;

                if (Enum.TryParse<T>(value, out result))
                {
                    return result;
                }
            }

            return defaultValue;
        }
    }
}
