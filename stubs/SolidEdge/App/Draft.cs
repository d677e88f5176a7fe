// Stands in for the CAD system's draft documents: sheets in a working and a background section. Nothing is drawn;
// SaveAs to pdf or an image writes a small real file for the active sheet.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolidEdge.Draft.Interop;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public class DraftDocument : Document, SolidEdge.Draft.Interop.DraftDocument
    {
        public DraftDocument(Application app, string fullName, DocumentData data, bool readOnly)
            : base(app, fullName, data, readOnly)
        {
        }

        public override DocumentTypeConstants Type => DocumentTypeConstants.igDraftDocument;
        public Sheets Sheets => new SheetList(this, Data.Sheets);
        public Sections Sections => new SectionList(this);
        public Sheet ActiveSheet => new DraftSheet(this, Data.Sheets.FirstOrDefault(x => x.Name == Data.ActiveSheet) ?? Data.Sheets.First());
    }

    public class DraftSheet : Sheet
    {
        private readonly DraftDocument _document;
        private readonly SheetData _data;

        public DraftSheet(DraftDocument document, SheetData data)
        {
            _document = document;
            _data = data;
        }

        public string Name => _data.Name;
        public SheetSectionTypeConstants SectionType => (SheetSectionTypeConstants)_data.Section;

        /// <summary>
        /// Only the stored active sheet name changes here; Solid Edge also brings that sheet up in
        /// the document's window.
        /// </summary>
        public void Activate()
        {
            _document.Data.ActiveSheet = _data.Name;
        }
    }

    public class SheetList : Sheets
    {
        private readonly List<DraftSheet> _sheets;

        public SheetList(DraftDocument document, IEnumerable<SheetData> sheets)
        {
            _sheets = sheets.Select(x => new DraftSheet(document, x)).ToList();
        }

        public int Count => _sheets.Count;
        public Sheet Item(object Index) => StandIn.Index.Find(_sheets, Index, x => x.Name);
        public IEnumerator GetEnumerator() => _sheets.GetEnumerator();
    }

    public class DraftSection : Section
    {
        private readonly DraftDocument _document;

        public DraftSection(DraftDocument document, SheetSectionTypeConstants type)
        {
            _document = document;
            Type = type;
        }

        public SheetSectionTypeConstants Type { get; }
        public Sheets Sheets => new SheetList(_document, _document.Data.Sheets.Where(x => x.Section == (int)Type));
    }

    public class SectionList : Sections
    {
        private readonly List<DraftSection> _sections;

        public SectionList(DraftDocument document)
        {
            _sections = new List<DraftSection> { new DraftSection(document, SheetSectionTypeConstants.igWorkingSection), new DraftSection(document, SheetSectionTypeConstants.igBackgroundSection) };
        }

        public int Count => _sections.Count;
        public Section Item(object Index) => _sections[System.Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => _sections.GetEnumerator();
    }
}
