using System;
using System.Collections.Generic;

namespace AlleVia.Common
{
    /// <summary>
    /// One translated item (a text, a control) of a namespace: its text and further properties
    /// (ToolTip, ...) in one language. The text is the property null.
    /// </summary>
    public class LRSItem
    {
        private readonly Dictionary<string, string> _values = new Dictionary<string, string>();

        public LRSItem(string id)
        {
            ID = id;
        }

        public string ID { get; private set; }

        /// <summary>
        /// True when a value was set after loading (captured in save mode).
        /// </summary>
        public bool Modified { get; private set; }

        public IEnumerable<string> Properties
        {
            get
            {
                foreach (string key in _values.Keys) yield return key.Length == 0 ? null : key;
            }
        }

        private static string Key(string property)
        {
            return property ?? string.Empty;
        }

        public string GetValue(string property)
        {
            string s;
            return _values.TryGetValue(Key(property), out s) ? s : null;
        }

        /// <summary>
        /// loaded is true for a value read from a provider, false for one set at run time.
        /// </summary>
        public void SetValue(string property, string value, bool loaded)
        {
            _values[Key(property)] = value;
            if (!loaded) Modified = true;
        }

        public bool HasProperty(string property)
        {
            return _values.ContainsKey(Key(property));
        }
    }

    /// <summary>
    /// The items of one namespace in one language, by ID.
    /// </summary>
    public class LRSNamespaceItem : Dictionary<string, LRSItem>
    {
        public LRSNamespaceItem(string ns)
            : base(LRS.CaseSensitive ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase)
        {
            Namespace = ns;
        }

        public string Namespace { get; private set; }

        /// <summary>
        /// Returns the item, adding an empty one when the namespace has none of that ID.
        /// </summary>
        public LRSItem GetItem(string id)
        {
            LRSItem li;
            if (!TryGetValue(id, out li))
                this[id] = li = new LRSItem(id);
            return li;
        }
    }

    public interface ILRS
    {
        Language Language { get; set; }
        string this[string key, string defaultValue] { get; }
        string this[string ns, string key, string defaultValue] { get; }
        string this[string key, string defaultValue, Language lang] { get; }
    }
}
