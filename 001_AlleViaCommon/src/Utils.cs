using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;

namespace AlleVia.Common
{
    public static class Utils
    {
        public static bool TestFlag(int value, int flag)
        {
            return (value & flag) == flag;
        }

        /// <summary>
        /// True inside the forms designer (design-time license context or the designer's
        /// process).
        /// </summary>
        public static bool IsInDesigner()
        {
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime) return true;
            using (Process p = Process.GetCurrentProcess())
                return p.ProcessName.Equals("devenv", StringComparison.OrdinalIgnoreCase);
        }
    }

    public static class StringUtils
    {
        /// <summary>
        /// string.Format that never throws on a format not matching its arguments: then the
        /// format text is returned followed by the arguments.
        /// </summary>
        public static string SafeFormat(string format, params object[] args)
        {
            if (format == null) return null;
            try
            {
                return string.Format(format, args ?? new object[0]);
            }
            catch (FormatException)
            {
                if (args == null || args.Length == 0) return format;
                return format + " " + string.Join(", ", args.Select(a => a == null ? "" : a.ToString()));
            }
        }
    }

    /// <summary>
    /// Typed helpers over System.Enum.
    /// </summary>
    public static class Enum<T> where T : struct
    {
        /// <summary>
        /// The values of T, each once (aliases share a value), in ascending order.
        /// </summary>
        public static IList<T> GetValues()
        {
            return Enum.GetValues(typeof(T)).Cast<T>().Distinct().ToList();
        }

        public static bool IsDefined(object value)
        {
            return Enum.IsDefined(typeof(T), value);
        }
    }
}
