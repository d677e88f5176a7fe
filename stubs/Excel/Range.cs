// Stand-in for Microsoft.Office.Interop.Excel.Range, with only the members SEholeTxt calls, over
// the cells of an NPOI sheet. Numbers come back as double, text as string, an empty cell as null.
using System;
using System.Text.RegularExpressions;
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Range
    {
        readonly Worksheet ws;
        readonly int row1, col1, row2, col2;

        internal Range(Worksheet ws, int row1, int col1, int row2, int col2)
        {
            this.ws = ws;
            this.row1 = row1;
            this.col1 = col1;
            this.row2 = row2;
            this.col2 = col2;
        }

        public int Row
        {
            get { return row1; }
        }

        public Range EntireColumn
        {
            get { return new Range(ws, 1, col1, ws.Sheet.Workbook.SpreadsheetVersion.MaxRows, col2); }
        }

        // The cell at RowIndex, ColumnIndex counted from the range's first cell; setting it sets its value.
        public dynamic this[int RowIndex, int ColumnIndex]
        {
            get { return Cell(RowIndex, ColumnIndex); }
            set { Cell(RowIndex, ColumnIndex).Value = value; }
        }

        Range Cell(int RowIndex, int ColumnIndex)
        {
            return new Range(ws, row1 + RowIndex - 1, col1 + ColumnIndex - 1, row1 + RowIndex - 1, col1 + ColumnIndex - 1);
        }

        public object Value
        {
            get { return ValueOf(GetCell(row1, col1, false)); }
            set
            {
                if (value is Range r)
                    value = r.Value;
                var cell = GetCell(row1, col1, true);
                if (value == null)
                    cell.SetBlank();
                else if (value is string s)
                    cell.SetCellValue(s);
                else if (value is bool b)
                    cell.SetCellValue(b);
                else
                    cell.SetCellValue(Convert.ToDouble(value));
            }
        }

        public object NumberFormat
        {
            get { return GetCell(row1, col1, true).CellStyle.GetDataFormatString(); }
            set
            {
                var format = (string)value;
                ICellStyle style;
                if (!ws.Parent.Formats.TryGetValue(format, out style))
                {
                    style = ws.Parent.Book.CreateCellStyle();
                    style.DataFormat = ws.Parent.Book.CreateDataFormat().GetFormat(format);
                    ws.Parent.Formats.Add(format, style);
                }
                // Only the first cell is formatted here, and its whole style is replaced; Excel
                // formats every cell of the range and keeps their fonts and borders.
                GetCell(row1, col1, true).CellStyle = style;
            }
        }

        // Searches the range's cells by rows, forwards or (xlPrevious) backwards, for a value
        // matching What (* and ? are wildcards); the found cell or null.
        public Range Find(object What, object After, object LookIn, object LookAt, object SearchOrder,
            object SearchDirection, object MatchCase, object MatchByte, object SearchFormat)
        {
            // After, LookIn, SearchOrder, MatchByte and SearchFormat are ignored, and the search
            // begins at the range's first cell; Excel begins after the After cell and wraps
            // around.
            var pattern = Regex.Escape(What.ToString()).Replace(@"\*", ".*").Replace(@"\?", ".");
            if (!(LookAt is XlLookAt.xlPart))
                pattern = "^" + pattern + "$";
            var re = new Regex(pattern, MatchCase is true ? RegexOptions.None : RegexOptions.IgnoreCase);
            bool back = SearchDirection is XlSearchDirection.xlPrevious;
            int last = Math.Min(row2, ws.Sheet.LastRowNum + 1);
            for (int i = 0; i <= last - row1; i++)
            {
                int r = back ? last - i : row1 + i;
                for (int j = 0; j <= col2 - col1; j++)
                {
                    int c = back ? col2 - j : col1 + j;
                    var v = ValueOf(GetCell(r, c, false));
                    if (v != null && re.IsMatch(Convert.ToString(v)))
                        return new Range(ws, r, c, r, c);
                }
            }
            return null;
        }

        ICell GetCell(int row, int col, bool create)
        {
            var r = ws.Sheet.GetRow(row - 1);
            if (r == null && create)
                r = ws.Sheet.CreateRow(row - 1);
            var c = r?.GetCell(col - 1);
            if (c == null && create)
                c = r.CreateCell(col - 1);
            return c;
        }

        static object ValueOf(ICell cell)
        {
            if (cell == null)
                return null;
            var type = cell.CellType == CellType.Formula ? cell.CachedFormulaResultType : cell.CellType;
            switch (type)
            {
                case CellType.Numeric: return cell.NumericCellValue;
                case CellType.String: return cell.StringCellValue;
                case CellType.Boolean: return cell.BooleanCellValue;
                default: return null;
            }
        }
    }
}
