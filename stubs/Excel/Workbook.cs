// Stand-in for Microsoft.Office.Interop.Excel.Workbook, Sheets and Worksheet, with only the
// members SEholeTxt calls, over an NPOI workbook read from the file.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Workbook
    {
        readonly Workbooks owner;
        readonly string fullName;
        internal readonly IWorkbook Book;
        internal readonly Dictionary<string, ICellStyle> Formats = new Dictionary<string, ICellStyle>();

        public Sheets Worksheets { get; }

        public string Name
        {
            get { return fullName.Substring(fullName.LastIndexOfAny(new[] { '/', '\\' }) + 1); }
        }

        internal Workbook(Workbooks owner, string filename)
        {
            this.owner = owner;
            fullName = filename;
            using (var fs = new FileStream(filename, FileMode.Open, FileAccess.Read))
                Book = WorkbookFactory.Create(fs);
            var sheets = new List<Worksheet>();
            for (int i = 0; i < Book.NumberOfSheets; i++)
                sheets.Add(new Worksheet(this, Book.GetSheetAt(i)));
            Worksheets = new Sheets(sheets);
        }

        public void Close(object SaveChanges, object Filename, object RouteWorkbook)
        {
            // A missing or false SaveChanges closes without saving here; Excel asks the user about
            // unsaved changes when alerts are on.
            if (SaveChanges is bool save && save)
            {
                using (var fs = new FileStream(Filename as string ?? fullName, FileMode.Create, FileAccess.Write))
                    Book.Write(fs);
            }
            owner.Items.Remove(this);
        }
    }

    public class Sheets : IEnumerable
    {
        readonly List<Worksheet> items;

        internal Sheets(List<Worksheet> items)
        {
            this.items = items;
        }

        // One-based, as in Excel.
        public object this[int Index]
        {
            // Only a number is accepted here; Excel also accepts a sheet name.
            get { return items[Index - 1]; }
        }

        public IEnumerator GetEnumerator()
        {
            return items.GetEnumerator();
        }
    }

    public class Worksheet
    {
        internal readonly Workbook Parent;
        internal readonly ISheet Sheet;

        internal Worksheet(Workbook parent, ISheet sheet)
        {
            Parent = parent;
            Sheet = sheet;
        }

        public string Name
        {
            get { return Sheet.SheetName; }
        }

        public Range Cells
        {
            get { return new Range(this, 1, 1, Sheet.Workbook.SpreadsheetVersion.MaxRows, Sheet.Workbook.SpreadsheetVersion.MaxColumns); }
        }
    }
}
