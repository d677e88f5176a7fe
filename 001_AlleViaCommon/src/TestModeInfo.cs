using System.Collections.Generic;

namespace AlleVia.Common
{
    /// <summary>
    /// Test modes set by lrsmagic.ini beside the assembly.
    /// </summary>
    public enum eTestMode
    {
        /// <summary>Texts show as loaded, defaults where missing.</summary>
        Normal,
        /// <summary>Texts show their namespace and ID instead.</summary>
        ShowID,
        /// <summary>Missing texts show "#" and their default.</summary>
        ShowMissing,
        /// <summary>Texts that are the same as the English ones show "!" before them.</summary>
        ShowUntranslated
    }

    /// <summary>
    /// Test mode settings; decides the text shown for a form item while test mode is on.
    /// </summary>
    public class TestModeInfo
    {
        public eTestMode Mode { get; set; }
        public Language Language { get; set; }

        public string GetResultValue(string value, string defaultValue, string property, string ns, string id, Dictionary<string, LRSNamespaceItem>[] items)
        {
            switch (Mode)
            {
                case eTestMode.ShowID:
                    return ns + LRS.DELIM + id + (property == null ? "" : LRS.PROPERTY_DELIM + property);
                case eTestMode.ShowMissing:
                    return string.IsNullOrEmpty(value) ? LRS.NOTFOUND + defaultValue : value;
                case eTestMode.ShowUntranslated:
                    if (string.IsNullOrEmpty(value)) return defaultValue;
                    Dictionary<string, LRSNamespaceItem> en = items[(int)Language.English];
                    if (Language != Language.English && en != null && en.ContainsKey(ns) && en[ns].ContainsKey(id)
                        && en[ns][id].GetValue(property) == value)
                        return "!" + value;
                    return value;
                default:
                    return string.IsNullOrEmpty(value) ? defaultValue : value;
            }
        }

        public string GetResultValue(string value, string defaultValue, LRSItem li, string ns, string property, Dictionary<string, LRSNamespaceItem>[] items)
        {
            return GetResultValue(value, defaultValue, property, ns, li.ID, items);
        }
    }
}
