/*
 * Two translation sources that share one XML layout. DebugProvider reads and writes loose files in
 * a folder; ZipProvider reads the same files packed in an archive and hands each entry's stream to
 * DebugProvider.LoadItemsFromXMLStream. Loading a namespace picks one language's element from
 * every Item row, so each call yields LRSItems for one language only. Save does the reverse,
 * merging the per-language dictionaries into one row per ID with one element per language. A
 * missing folder, file or entry gives an empty result.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Xml;

namespace AlleVia.Common.LangResImpl
{
    /// <summary>
    /// A source of translations: the namespaces it serves and their items per language.
    /// </summary>
    public interface ILRSProvider
    {
        IEnumerable<string> GetNamespaces();
        IEnumerable<LRSItem> LoadNamespace(string ns, Language lng);
    }

    /// <summary>
    /// Translations kept as one XML file per namespace ("namespace.xml") in the LRS folder of the
    /// solution (SolutionDirLevel folders above the assembly). File form:
    /// &lt;LRS&gt;&lt;Item&gt;&lt;ID&gt;key#property&lt;/ID&gt;&lt;EN&gt;text&lt;/EN&gt;&lt;DE&gt;...&lt;/DE&gt;&lt;/Item&gt;...&lt;/LRS&gt;
    /// Save writes the captured items back.
    /// </summary>
    public class DebugProvider : ILRSProvider
    {
        private const string EXT = ".xml";
        private const string ITEM = "Item";
        private const string ID = "ID";
        private readonly string _folder;

        public DebugProvider()
            : this(DefaultFolder())
        {
        }

        public DebugProvider(string folder)
        {
            _folder = folder;
        }

        private static string DefaultFolder()
        {
            string dir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // Climbs at most LRS.SolutionDirLevel parents and stops early at the root. Example:
            // with level 2 and the assembly in C:\s\bin\Debug, the folder is C:\s\LRS.
            for (int i = 0; i < LRS.SolutionDirLevel && Directory.GetParent(dir) != null; i++)
                dir = Directory.GetParent(dir).FullName;
            return Path.Combine(dir, "LRS");
        }

        public IEnumerable<string> GetNamespaces()
        {
            if (!Directory.Exists(_folder)) return new string[0];
            // ToList lists the directory once, at the call, instead of on each enumeration.
            return Directory.GetFiles(_folder, "*" + EXT).Select(Path.GetFileNameWithoutExtension).ToList();
        }

        public IEnumerable<LRSItem> LoadNamespace(string ns, Language lng)
        {
            string file = Path.Combine(_folder, ns + EXT);
            if (!File.Exists(file)) return new LRSItem[0];
            using (Stream s = File.OpenRead(file))
                return LoadItemsFromXMLStream(s, lng).Values;
        }

        /// <summary>
        /// Splits "key#property" into the item ID and the property (null for the text itself).
        /// </summary>
        public static void GetRealID(string id, out string realId, out string property)
        {
            // Only the first delimiter splits. Example in the form above: "btnOk#ToolTipText"
            // gives btnOk and ToolTipText; "btnOk" gives property null, which is the text.
            int i = id.IndexOf(LRS.PROPERTY_DELIM);
            if (i < 0)
            {
                realId = id;
                property = null;
            }
            else
            {
                realId = id.Substring(0, i);
                property = id.Substring(i + 1);
            }
        }

        /// <summary>
        /// Reads the items of one language from an XML stream in the form above.
        /// </summary>
        public static Dictionary<string, LRSItem> LoadItemsFromXMLStream(Stream stream, Language lng)
        {
            Dictionary<string, LRSItem> items = new Dictionary<string, LRSItem>();
            XmlDocument doc = new XmlDocument();
            doc.Load(stream);
            // The symbol of lng names the child element read from each row.
            string symb = LRS.LangToSymbol(lng);
            foreach (XmlNode node in doc.DocumentElement.ChildNodes)
            {
                XmlElement el = node as XmlElement;
                // Non-element nodes such as comments, and rows without an ID element, are skipped.
                if (el == null || el[ID] == null) continue;
                string rid, prop;
                GetRealID(el[ID].InnerText, out rid, out prop);
                LRSItem li;
                // Rows with the same real ID merge into one LRSItem, one property per row; a
                // repeated ID and property overwrites the earlier value. A row lacking this
                // language's element still records the property as an empty string, marked loaded
                // so Modified stays false.
                if (!items.TryGetValue(rid, out li)) items.Add(rid, li = new LRSItem(rid));
                li.SetValue(prop, el[symb] == null ? string.Empty : el[symb].InnerText, true);
            }
            return items;
        }

        /// <summary>
        /// Writes every namespace that holds captured items, all languages in one file per
        /// namespace; namespaces in skip (served by other providers) are left.
        /// </summary>
        public void Save(Dictionary<string, LRSNamespaceItem>[] items, ICollection<string> skip)
        {
            // Namespaces are gathered across all languages, so a captured item in any one language
            // makes its namespace be rewritten with every language; the sorted set drops
            // duplicates and fixes the writing order.
            SortedSet<string> namespaces = new SortedSet<string>();
            foreach (Dictionary<string, LRSNamespaceItem> lang in items)
                if (lang != null)
                    foreach (LRSNamespaceItem ni in lang.Values)
                        if (!skip.Contains(ni.Namespace) && ni.Values.Any(li => li.Modified)) namespaces.Add(ni.Namespace);

            Directory.CreateDirectory(_folder);
            foreach (string ns in namespaces)
            {
                XmlDocument doc = new XmlDocument();
                XmlElement root = doc.CreateElement("LRS");
                doc.AppendChild(root);
                Dictionary<string, XmlElement> rows = new Dictionary<string, XmlElement>();
                // Index 0 (Empty) is skipped and each other index is cast to Language for its
                // symbol, so the array must be indexed by the enum's numbering.
                for (int idx = 1; idx < items.Length; idx++)
                {
                    LRSNamespaceItem ni;
                    if (items[idx] == null || !items[idx].TryGetValue(ns, out ni)) continue;
                    string symb = LRS.LangToSymbol((Language)idx);
                    foreach (LRSItem li in ni.Values)
                        foreach (string prop in li.Properties)
                        {
                            // Rebuilds the stored ID, the inverse of GetRealID: the plain ID for
                            // the text, ID plus delimiter plus property otherwise.
                            string id = prop == null ? li.ID : li.ID + LRS.PROPERTY_DELIM + prop;
                            XmlElement row;
                            // One row per ID collects the elements of all languages; rows are
                            // appended in first-seen order, so the lowest language index holding
                            // an ID fixes its position in the file.
                            if (!rows.TryGetValue(id, out row))
                            {
                                rows.Add(id, row = doc.CreateElement(ITEM));
                                row.AppendChild(doc.CreateElement(ID)).InnerText = id;
                                root.AppendChild(row);
                            }
                            row.AppendChild(doc.CreateElement(symb)).InnerText = li.GetValue(prop);
                        }
                }
                // The file is replaced as a whole and afterwards holds only the rows built from
                // the dictionaries.
                doc.Save(Path.Combine(_folder, ns + EXT));
            }
        }
    }

    /// <summary>
    /// The released translations: a zip archive (resources.lrs) holding one "namespace.xml" in
    /// the DebugProvider form per namespace. A missing archive serves no namespace.
    /// </summary>
    public class ZipProvider : ILRSProvider
    {
        private const string EXT = ".xml";
        private readonly string _file;

        public ZipProvider(string file)
        {
            _file = file;
        }

        public IEnumerable<string> GetNamespaces()
        {
            // The list is materialized before the archive is disposed. Entries match on Name,
            // ignoring case, but the extension is cut from FullName, so an entry inside a folder
            // gives a namespace that includes its path.
            if (!File.Exists(_file)) return new string[0];
            using (ZipArchive zip = ZipFile.OpenRead(_file))
                return zip.Entries.Where(e => e.Name.EndsWith(EXT, StringComparison.OrdinalIgnoreCase))
                    .Select(e => e.FullName.Substring(0, e.FullName.Length - EXT.Length)).ToList();
        }

        public IEnumerable<LRSItem> LoadNamespace(string ns, Language lng)
        {
            if (!File.Exists(_file)) return new LRSItem[0];
            using (ZipArchive zip = ZipFile.OpenRead(_file))
            {
                // GetEntry needs the exact entry path; the archive is opened anew on each call.
                ZipArchiveEntry entry = zip.GetEntry(ns + EXT);
                if (entry == null) return new LRSItem[0];
                using (Stream s = entry.Open())
                    return DebugProvider.LoadItemsFromXMLStream(s, lng).Values;
            }
        }
    }
}
