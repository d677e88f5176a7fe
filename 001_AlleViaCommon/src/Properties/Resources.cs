using System.IO;
using System.Reflection;

namespace AlleVia.Common.Properties
{
    /// <summary>
    /// The assembly's own resources.
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// Texts of namespace "AlleVia.Common.Base-STRINGS" (key names) in the DebugProvider form.
        /// </summary>
        internal static string AlleVia_Common_Base_STRING
        {
            get
            {
                using (Stream s = Assembly.GetExecutingAssembly().GetManifestResourceStream("AlleVia.Common.Properties.AlleVia.Common.Base-STRINGS.xml"))
                using (StreamReader r = new StreamReader(s))
                    return r.ReadToEnd();
            }
        }
    }
}
