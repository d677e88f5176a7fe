/*
 * Adapters that hand language-resource items to the LRS system, one namespace at a time.
 * ResourceProvider keeps one XML string per namespace and parses it on each request through
 * DebugProvider. XMLElementProvider collects "LRS" XML elements under namespace names and builds
 * the items itself, merging entries that share a real ID.
 */
using System.IO;
using System.Text;
using System.Collections.Generic;
using System.Xml;
namespace AlleVia.Common.LangResImpl
{
    public class ResourceProvider:ILRSProvider
    {
        Dictionary<string, string> _nsres;
        /// <summary>
        /// Pairs namespaces[i] with resources[i]. If the same namespace is given twice, the later
        /// resource string replaces the earlier one.
        /// </summary>
        public ResourceProvider(string[] namespaces, string[] resources)
        {
            _nsres = new Dictionary<string, string>();
            for (int i=0;i<namespaces.Length;i++)
            {
                _nsres[namespaces[i]] = resources[i];
            }
        }
        public IEnumerable<string> GetNamespaces()
        {
            return _nsres.Keys;
        }
        public IEnumerable<LRSItem> LoadNamespace(string ns, Language lng)
        {
            // An unknown namespace throws KeyNotFoundException at this indexer. The stored XML
            // text is encoded as UTF-8 into a memory stream and parsed again on every call.
            using (Stream resms=new MemoryStream(UTF8Encoding.UTF8.GetBytes(_nsres[ns])))
            {
                return DebugProvider.LoadItemsFromXMLStream(resms, lng).Values;
            }
        }
    }
    public class XMLElementProvider : ILRSProvider
    {
        Dictionary<string, List<XmlElement>> _elsNS = new Dictionary<string, List<XmlElement>>();
        public XMLElementProvider(params XmlElement[] nsElements)
        {
            foreach (XmlElement item in nsElements) Add(item);
        }
        public void Add(XmlElement nsElement)
        {
            // The element's local name becomes the namespace, and its first child named "LRS" is
            // stored.
            Add(nsElement.LocalName, nsElement["LRS"]);
        }

        /// <summary>
        /// Several elements may be added under one namespace, and LoadNamespace reads them in the
        /// order they were added.
        /// </summary>
        public void Add(string ns, XmlElement lrElement)
        {
            if(!_elsNS.ContainsKey(ns)) _elsNS.Add(ns, new List<XmlElement>());
            _elsNS[ns].Add(lrElement);
        }
        public IEnumerable<string> GetNamespaces()
        {
            return _elsNS.Keys;
        }
        public IEnumerable<LRSItem> LoadNamespace(string ns, Language lng)
        {
            Dictionary<string, LRSItem> lrss = new Dictionary<string,LRSItem>();
            // An unknown namespace gives an empty result rather than an exception.
            if (_elsNS.ContainsKey(ns))
            {
                string symb = LRS.LangToSymbol(lng);
                foreach (XmlElement item in _elsNS[ns])
                {
                    foreach (XmlElement lrs in item)
                    {
                        string rid, rns;
                        DebugProvider.GetRealID(lrs["ID"].InnerText, out rid, out rns);
                        LRSItem lrsi;
                        // Entries whose IDs resolve to the same real ID are merged into one
                        // LRSItem, each adding its own value for its part of the ID.
                        if (!lrss.TryGetValue(rid, out lrsi)) lrss.Add(rid, lrsi = new LRSItem(rid));
                        // If a child element has no element for the requested language symbol, an
                        // empty string is stored.
                        lrsi.SetValue(rns, lrs[symb]==null?string.Empty:lrs[symb].InnerText, true);
                    }
                }
            }
            return lrss.Values;
        }
    }
}
