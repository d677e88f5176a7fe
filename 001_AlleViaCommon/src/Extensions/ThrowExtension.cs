/*
 * Guard helpers called as extension methods at the top of other methods; each throws
 * ArgumentNullException for null, naming the parameter when a name is given, and ArgumentException
 * for the further checks.
 */
using System;
using System.Collections;

namespace AlleVia.Common.Extensions
{
    public static class ThrowExtension
    {
        public static void ThrowIfNull<T>(this T value, string name = null)
        {
            if (value == null) throw new ArgumentNullException(name);
        }

        public static void ThrowIfNullOrEmpty(this string value, string name = null)
        {
            if (value == null) throw new ArgumentNullException(name);
            if (value.Length == 0) throw new ArgumentException("Value cannot be empty.", name);
        }

        public static void ThrowIfNullOrNullElements(this IEnumerable values, string name = null)
        {
            if (values == null) throw new ArgumentNullException(name);
            // The whole sequence is enumerated, so a lazy or one-shot enumerable is consumed by
            // this check.
            foreach (object o in values)
                if (o == null) throw new ArgumentException("Collection contains a null element.", name);
        }
    }
}
