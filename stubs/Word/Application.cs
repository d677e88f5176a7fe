// Stands in for Word's automation objects (Microsoft.Office.Interop.Word Application, Documents, Document):
// documents are .docx files opened in memory with the Open XML SDK and written by SaveAs2.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    public class Application
    {
        public Application()
        {
            Documents = new Documents(this);
        }

        public Documents Documents { get; }

        /// <summary>Brings the window to the front; there is no window here.</summary>
        public void ShowMe()
        {
        }

        /// <summary>Closes every open document without saving.</summary>
        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            foreach (var document in Documents.ToList())
            {
                document.Close();
            }
        }
    }

    public class Documents : IEnumerable<Document>
    {
        private readonly Application _application;
        private readonly List<Document> _documents = new List<Document>();

        internal Documents(Application application)
        {
            _application = application;
        }

        public int Count => _documents.Count;

        public Document Open(object FileName)
        {
            var document = new Document(_application, (string)FileName, this);
            _documents.Add(document);
            return document;
        }

        internal void Remove(Document document) => _documents.Remove(document);

        public IEnumerator<Document> GetEnumerator() => _documents.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Document
    {
        private readonly Documents _owner;
        private MemoryStream _stream;
        private WordprocessingDocument _package;

        internal Document(Application application, string fileName, Documents owner)
        {
            Application = application;
            FullName = fileName;
            _owner = owner;
            _stream = new MemoryStream();
            using (var file = File.OpenRead(fileName))
            {
                file.CopyTo(_stream);
            }
            _package = WordprocessingDocument.Open(_stream, true);
        }

        public Application Application { get; }

        public string FullName { get; private set; }

        internal MainDocumentPart MainPart => _package.MainDocumentPart;

        internal W.Body Body => _package.MainDocumentPart.Document.Body;

        /// <summary>The whole body.</summary>
        public Range Content => new Range(this, Body.ChildElements.Where(x => !(x is W.SectionProperties)).ToList());

        public Bookmarks Bookmarks => new Bookmarks(this);

        /// <summary>Body blocks from Start up to End (exclusive), positions as Bookmark.Start/End give them.</summary>
        public Range Range(ref object Start, ref object End)
        {
            var blocks = Body.ChildElements.ToList();
            var start = Convert.ToInt32(Start);
            var end = Convert.ToInt32(End);
            return new Range(this, blocks.Skip(start).Take(end - start).ToList());
        }

        public void Activate()
        {
        }

        /// <summary>
        /// Only FileName is used: the .docx package is written whatever FileFormat asks for,
        /// whereas Word converts to the requested format.
        /// </summary>
        public void SaveAs2(ref object FileName, ref object FileFormat, ref object LockComments, ref object Password, ref object AddToRecentFiles,
            ref object WritePassword, ref object ReadOnlyRecommended, ref object EmbedTrueTypeFonts, ref object SaveNativePictureFormat,
            ref object SaveFormsData, ref object SaveAsAOCELetter, ref object Encoding, ref object InsertLineBreaks, ref object AllowSubstitutions,
            ref object LineEnding, ref object AddBiDiMarks, ref object CompatibilityMode)
        {
            var path = (string)FileName;
            _package.Save();
            File.WriteAllBytes(path, _stream.ToArray());
            FullName = path;
        }

        /// <summary>
        /// SaveChanges is ignored and nothing is saved, unlike Word, which saves first when passed
        /// wdSaveChanges.
        /// </summary>
        public void Close(ref object SaveChanges, ref object OriginalFormat, ref object RouteDocument)
        {
            Close();
        }

        internal void Close()
        {
            if (_package == null)
            {
                return;
            }
            _package.Dispose();
            _package = null;
            _stream.Dispose();
            _owner.Remove(this);
        }
    }
}
