// Stand-in for Microsoft.Office.Interop.Excel.Application and Workbooks (the Excel program),
// with only the members SEholeTxt calls. Workbooks are read and written with NPOI: .xls and
// .xlsx are read, a workbook is saved in the format it was opened in.
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
    public class Application
    {
        public Workbooks Workbooks { get; }

        public Application()
        {
            Workbooks = new Workbooks();
        }

        // Open workbooks are dropped without saving, as Excel does with alerts off.
        public void Quit()
        {
            Workbooks.Items.Clear();
        }
    }

    public class Workbooks : IEnumerable
    {
        internal readonly List<Workbook> Items = new List<Workbook>();

        public Workbook Open(string Filename, object UpdateLinks, object ReadOnly, object Format, object Password,
            object WriteResPassword, object IgnoreReadOnlyRecommended, object Origin, object Delimiter, object Editable,
            object Notify, object Converter, object AddToMru, object Local)
        {
            var wb = new Workbook(this, Filename);
            Items.Add(wb);
            return wb;
        }

        // A copy, so that workbooks can be closed while they are enumerated.
        public IEnumerator GetEnumerator()
        {
            return Items.ToArray().GetEnumerator();
        }
    }
}
