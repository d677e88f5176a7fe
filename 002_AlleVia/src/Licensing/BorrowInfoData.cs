/*
 * Keeps a list of borrow entries, each pairing a FlexnetBorrowKey with a server, stored as XML in
 * a fixed file under the machine-wide application data folder. Load returns an empty set when that
 * file is missing and otherwise deserializes it; Save writes the whole list back. Entries are
 * found by key: AddOrModify updates or appends, FindServer returns a match or null, Remove drops
 * one. Changes stay in memory until Save is called.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace AlleVia.Licensing
{
    [Serializable]
    public class BorrowInfoData
    {
        /// <summary>
        /// The path is built once; spaces in the vendor folder name become underscores.
        /// </summary>
        [NonSerialized]
        static string FILE_PATH = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Sample Vendor Inc".Replace(' ', '_'), "Licensing", "BorrowCache.xml");

        public List<BorrowInfoItem> Data { get; set; } = new List<BorrowInfoItem>();

        internal static BorrowInfoData Load()
        {
            if (!File.Exists(FILE_PATH))
            {
                return new BorrowInfoData();
            }

            using (StreamReader jsonFile = new StreamReader(FILE_PATH))
            {
                XmlSerializer ser = new XmlSerializer(typeof(BorrowInfoData));
                var data = ser.Deserialize(jsonFile) as BorrowInfoData;
                return data;
             }
        }
        internal void Save()
        {
            // The file is rewritten with the full current list.
            using (StreamWriter jsonFile = new StreamWriter(FILE_PATH))
            {
                XmlSerializer ser = new XmlSerializer(typeof(BorrowInfoData));
                ser.Serialize(jsonFile, this);
            }
        }

        internal void AddOrModify(BorrowInfoItem item)
        {
            // String == is ordinal and case-sensitive, so keys differing only by case are separate
            // entries.
            var found = Data.Where(x => x.FlexnetBorrowKey == item.FlexnetBorrowKey).FirstOrDefault();
            if (found != null)
            {
                // modify it
                found.Server = item.Server;
                // Only Server is copied; the existing entry object stays in the list.
                return;
            }
            // add new
            Data.Add(item);
        }

        internal BorrowInfoItem FindServer(string flexnetBorrowKey)
        {
            // Returns the first entry with this key, or null when none matches.
            var res = Data.Where(x => x.FlexnetBorrowKey == flexnetBorrowKey).FirstOrDefault();
            return res;
        }

        internal void Remove(string flexnetBorrowKey)
        {
            var found = Data.Where(x => x.FlexnetBorrowKey == flexnetBorrowKey).FirstOrDefault();
            if (found != null)
            {
                // Only the first match is removed; AddOrModify never adds a second entry with an
                // existing key.
                Data.Remove(found);
            }
        }

        internal List<string> GetKeys()
        {
            // Keys come back in list order, including any null keys.
            return Data.Select(x => x.FlexnetBorrowKey).ToList();
        }
    }

    [Serializable]
    public class BorrowInfoItem
    {
        public string FlexnetBorrowKey { get; set; }
        public string Server { get; set; }
    }
}
