/*
 * Small helpers around RegistryKey that read or write a single value under an optional subkey, and
 * join key path segments. Read and write swallow every exception, reporting failure only through
 * the default value or false.
 */
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq;

namespace AlleVia.Licensing
{
    public static class Registry
    {
        private const char KEY_DELIMITER = '\\';

        public static object ReadValue(RegistryKey key, string propertyName)
        {
            return Registry.ReadValue(key, "", propertyName, (object)null);
        }

        /// <summary>
        /// Returns defaultValue when the subkey is missing, the value is absent, or anything
        /// throws, including a null key. The subkey is closed after a successful read.
        /// </summary>
        public static object ReadValue(RegistryKey key, string subKey, string propertyName, object defaultValue)
        {
            object obj = defaultValue;
            try
            {
                RegistryKey registryKey = key.OpenSubKey(subKey);
                if (registryKey != null)
                {
                    obj = registryKey.GetValue(propertyName, defaultValue);
                    registryKey.Close();
                }
            }
            catch (Exception)
            {
            }
            return obj;
        }

        public static bool WriteValue(RegistryKey key, string propertyName, object value)
        {
            return Registry.WriteValue(key, "", propertyName, value, RegistryValueKind.String);
        }

        public static bool WriteValue(
          RegistryKey key,
          string subKey,
          string propertyName,
          object value,
          RegistryValueKind valueKind)
        {
            bool flag = false;
            try
            {
                // Opens the subkey for writing first and creates it only if it is missing. A false
                // result covers any exception, such as denied access.
                RegistryKey registryKey = key.OpenSubKey(subKey, true);
                if (registryKey == null)
                    registryKey = key.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree);
                if (registryKey != null)
                {
                    registryKey.SetValue(propertyName, value, valueKind);
                    registryKey.Close();
                    flag = true;
                }
            }
            catch (Exception)
            {
            }
            return flag;
        }

        public static string BuildKey(IEnumerable<string> keys)
        {
            // Trims trailing backslashes, not leading ones, from each piece before joining, so
            // {"Software\", "App"} gives Software\App. A single item comes back untrimmed, and an
            // empty sequence makes Aggregate throw InvalidOperationException.
            return keys == null ? null : keys.Aggregate((working, next) => working.TrimEnd(new char[1]
            {
        '\\'
            }) + "\\" + next.TrimEnd(new char[1] { '\\' }));
        }
    }
}
