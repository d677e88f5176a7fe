/*
 * Keeps typed settings as values of one registry key under the current user. The constructor opens
 * or creates that key once and holds it. Get reads a value back as T by trying, in turn, a direct
 * cast, a string conversion, Enum.Parse and a static TryParse found by reflection. Put first
 * passes the value through a matching static Serialize overload of this class, so colors go in as
 * ARGB integers and come back through this class's TryParse. Dispose releases the key, so Get and
 * Put must come before it.
 */
using PartCompare.Application.Interfaces;
using PartCompare.Utils;
using SolidEdge.Framework.Interop;
using System;
using System.Drawing;
using System.Reflection;
using System.Windows;
using Microsoft.Win32;

namespace PartCompare.Application.Infrastructure
{
    public class RegistrySettingsStorage : ISettingsStorage, IDisposable
    {
        private RegistryKey _settingsKey;

        public RegistrySettingsStorage(string rootSEPath, string settingsPath)
        {
            // The root key is only needed to reach the settings subkey and is released here;
            // _settingsKey stays open as its own handle.
            using (var seRootKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(rootSEPath))
            {
                // Opens the settings subkey for writing and creates it if missing, as the root
                // key is.
                _settingsKey = seRootKey.OpenSubKey(settingsPath, true) ??
                          seRootKey.CreateSubKey(settingsPath, true);
                seRootKey.Flush();
            }
        }

        public T Get<T>(string key, T @default = default(T))
        {
            object result = _settingsKey.GetValue(key, @default);
            
            if (result == null)
                return @default;
            if (result is T)
                return (T)result;
            if (typeof(T) == typeof(string))
            {
                result = result.ToString();
                return (T)result;
            }

            var resultStr = result.ToString();
            var convertedValue = @default;

            if (typeof(T).IsEnum)
            {

                try
                {
                    convertedValue = (T)Enum.Parse(typeof(T), resultStr);
                }
                catch (Exception ex)
                {
                    Logger.Error(ex);
                }
                return convertedValue;
            }

            // Looks for TryParse(string, out T) on T first, then on this class, which supplies one
            // for Color. Example: Get<int> on the stored string "42" finds int.TryParse and
            // returns 42.
            var types = new Type[]{typeof(string), typeof(T).MakeByRefType()};
            var tryParseMethod = typeof(T).GetMethod("TryParse", types) 
                ?? typeof(RegistrySettingsStorage).GetMethod("TryParse", types); 
            if (tryParseMethod == null)
                return @default;

            // The out argument comes back in parameters[1]. TryParse's bool result is not checked,
            // so a failed parse returns what TryParse wrote, such as 0 for int, rather than
            // @default.
            object[] parameters = { resultStr, convertedValue };
            tryParseMethod.Invoke(null, parameters);
            return (T)parameters[1];
        }

        public void Put<T>(string key, T value)
        {
            object serialized = value;
            // Only a Serialize overload of this class whose parameter fits T (Color here) is used;
            // other values are written as they are.
            var serializeMethod = typeof(RegistrySettingsStorage).GetMethod("Serialize", new[] { typeof(T) });
            if (serializeMethod != null)
            {
                serialized = serializeMethod.Invoke(this, new object[] { value });
            }
            _settingsKey.SetValue(key, serialized);
        }

        /// <summary>
        /// Stores a Color as its 32-bit ARGB integer, which the registry keeps as a DWORD.
        /// </summary>
        public static object Serialize(System.Drawing.Color value)
        {
            return value.ToArgb();
        }

        public static bool TryParse(string str, out System.Drawing.Color result)
        {
            result = default(System.Drawing.Color);

            System.Drawing.ColorConverter converter = new System.Drawing.ColorConverter();
            var obj = converter.ConvertFromString(str);
            if (obj is System.Drawing.Color){
               result = (System.Drawing.Color)obj;
               return true;
            }
            return false;
        }

        public void Dispose()
        {
            try
            {
                _settingsKey.Flush();
                _settingsKey.Close();
            }
            finally
            {
                _settingsKey.Dispose();
            }
        }


    }
}
