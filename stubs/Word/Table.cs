// Stands in for Word's tables (Microsoft.Office.Interop.Word Tables, Table, Rows, Row, Columns, Column, Cells, Cell,
// Shading) over the Open XML table elements.
using System;
using System.Collections.Generic;
using System.Linq;
using DocumentFormat.OpenXml;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    public class Tables
    {
        private readonly Document _document;
        private readonly List<W.Table> _tables;

        internal Tables(Document document, List<W.Table> tables)
        {
            _document = document;
            _tables = tables;
        }

        public int Count => _tables.Count;

        public Table this[int index] => new Table(_document, _tables[index - 1]);
    }

    public class Table
    {
        private readonly Document _document;
        private readonly W.Table _table;
        private WdPreferredWidthType _preferredWidthType = WdPreferredWidthType.wdPreferredWidthPoints;

        internal Table(Document document, W.Table table)
        {
            _document = document;
            _table = table;
        }

        private W.TableProperties Properties => _table.GetFirstChild<W.TableProperties>() ?? _table.PrependChild(new W.TableProperties());

        public Rows Rows => new Rows(_document, _table);

        public Columns Columns => new Columns(_table);

        public bool AllowAutoFit
        {
            get { return Properties.TableLayout?.Type?.Value != W.TableLayoutValues.Fixed; }
            set { Properties.TableLayout = new W.TableLayout { Type = value ? W.TableLayoutValues.Autofit : W.TableLayoutValues.Fixed }; }
        }

        /// <summary>
        /// The type lives only in this wrapper and starts as points, and Tables[i] builds a new
        /// Table each time, so it is neither read from the document nor kept between lookups,
        /// unlike Word's.
        /// </summary>
        public WdPreferredWidthType PreferredWidthType
        {
            get { return _preferredWidthType; }
            set { _preferredWidthType = value; }
        }

        public float PreferredWidth
        {
            get { return Columns.FromWidth(Properties.TableWidth); }
            set { Properties.TableWidth = new W.TableWidth { Type = Columns.WidthType(_preferredWidthType), Width = Columns.WidthValue(_preferredWidthType, value) }; }
        }
    }

    public class Rows : IEnumerable<Row>
    {
        private readonly Document _document;
        private readonly W.Table _table;

        internal Rows(Document document, W.Table table)
        {
            _document = document;
            _table = table;
        }

        public int Count => _table.Elements<W.TableRow>().Count();

        public Row this[int index] => new Row(_document, _table.Elements<W.TableRow>().ElementAt(index - 1));

        /// <summary>
        /// A new row shaped and formatted like the last one (or like the row it goes before), empty.
        /// </summary>
        public Row Add(ref object BeforeRow)
        {
            var before = (BeforeRow as Row)?.Element;
            var model = before ?? _table.Elements<W.TableRow>().Last();
            var row = (W.TableRow)model.CloneNode(true);
            foreach (var cell in row.Elements<W.TableCell>())
            {
                // Only the first paragraph stays, holding an empty run with the first run's format.
                var paragraphs = cell.Elements<W.Paragraph>().ToList();
                var format = cell.Descendants<W.Run>().FirstOrDefault()?.RunProperties?.CloneNode(true);
                cell.Elements().Where(x => !(x is W.TableCellProperties)).Skip(1).ToList().ForEach(x => x.Remove());
                var first = cell.Elements<W.Paragraph>().FirstOrDefault() ?? cell.AppendChild(new W.Paragraph());
                first.Elements().Where(x => !(x is W.ParagraphProperties)).ToList().ForEach(x => x.Remove());
                if (format != null)
                {
                    first.Append(new W.Run(format));
                }
            }
            if (before != null)
            {
                before.InsertBeforeSelf(row);
            }
            else
            {
                model.InsertAfterSelf(row);
            }
            return new Row(_document, row);
        }

        public IEnumerator<Row> GetEnumerator() => _table.Elements<W.TableRow>().Select(x => new Row(_document, x)).ToList().GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Row
    {
        private readonly Document _document;

        internal Row(Document document, W.TableRow row)
        {
            _document = document;
            Element = row;
        }

        internal W.TableRow Element { get; }

        public Cells Cells => new Cells(_document, Element.Elements<W.TableCell>().ToList());

        public Range Range => new Range(_document, new List<OpenXmlElement> { Element });

        public WdRowAlignment Alignment
        {
            get { return Element.TableRowProperties?.GetFirstChild<W.TableJustification>()?.Val?.Value == W.TableRowAlignmentValues.Center ? WdRowAlignment.wdAlignRowCenter : WdRowAlignment.wdAlignRowLeft; }
            set
            {
                var properties = Element.TableRowProperties ?? Element.PrependChild(new W.TableRowProperties());
                properties.Elements<W.TableJustification>().ToList().ForEach(x => x.Remove());
                properties.Append(new W.TableJustification { Val = value == WdRowAlignment.wdAlignRowCenter ? W.TableRowAlignmentValues.Center : W.TableRowAlignmentValues.Left });
            }
        }

        public void Delete()
        {
            Element.Remove();
        }
    }

    public class Cells
    {
        private readonly Document _document;
        private readonly List<W.TableCell> _cells;

        internal Cells(Document document, List<W.TableCell> cells)
        {
            _document = document;
            _cells = cells;
        }

        public int Count => _cells.Count;

        public Cell this[int index] => new Cell(_document, _cells[index - 1]);

        /// <summary>The cells become the first one, spanning their columns and holding their text.</summary>
        public void Merge()
        {
            // Cells from different rows are also joined into one cell with their spans added,
            // whereas Word merges cells of one column vertically.
            if (_cells.Count < 2)
            {
                return;
            }
            var first = _cells[0];
            var span = _cells.Sum(c => c.TableCellProperties?.GridSpan?.Val?.Value ?? 1);
            var properties = first.TableCellProperties ?? first.PrependChild(new W.TableCellProperties());
            properties.GridSpan = new W.GridSpan { Val = span };
            if (properties.TableCellWidth?.Type?.Value == W.TableWidthUnitValues.Dxa)
            {
                properties.TableCellWidth.Width = _cells.Sum(c => int.Parse(c.TableCellProperties?.TableCellWidth?.Width?.Value ?? "0")).ToString();
            }
            foreach (var cell in _cells.Skip(1))
            {
                foreach (var paragraph in cell.Elements<W.Paragraph>().Where(p => p.InnerText.Length > 0).ToList())
                {
                    first.Append(paragraph.CloneNode(true));
                }
                cell.Remove();
            }
        }
    }

    public class Cell
    {
        private readonly Document _document;
        private readonly W.TableCell _cell;

        internal Cell(Document document, W.TableCell cell)
        {
            _document = document;
            _cell = cell;
        }

        public Range Range => new Range(_document, new List<OpenXmlElement> { _cell });

        public Shading Shading => new Shading(_cell);

        /// <summary>In points: the cell's own width, else its column's width in the table grid.</summary>
        public float Width
        {
            // Width can only be read here; Word's Cell.Width can also be set.
            get
            {
                var width = _cell.TableCellProperties?.TableCellWidth;
                if (width?.Type?.Value == W.TableWidthUnitValues.Dxa)
                {
                    return int.Parse(width.Width.Value) / 20f;
                }
                var index = _cell.ElementsBefore().OfType<W.TableCell>().Count();
                var column = _cell.Ancestors<W.Table>().First().GetFirstChild<W.TableGrid>()?.Elements<W.GridColumn>().ElementAtOrDefault(index);
                return column?.Width == null ? 0f : int.Parse(column.Width.Value) / 20f;
            }
        }
    }

    public class Shading
    {
        private readonly W.TableCell _cell;

        internal Shading(W.TableCell cell)
        {
            _cell = cell;
        }

        /// <summary>An OLE colour (0x00BBGGRR), kept as the cell's fill.</summary>
        public WdColor BackgroundPatternColor
        {
            get
            {
                var fill = _cell.TableCellProperties?.Shading?.Fill?.Value;
                if (fill == null || fill == "auto")
                {
                    return WdColor.wdColorAutomatic;
                }
                var rgb = Convert.ToInt32(fill, 16);
                return (WdColor)(((rgb & 0xFF) << 16) | (rgb & 0xFF00) | ((rgb >> 16) & 0xFF));
            }
            set
            {
                var properties = _cell.TableCellProperties ?? _cell.PrependChild(new W.TableCellProperties());
                var ole = (int)value;
                properties.Shading = new W.Shading
                {
                    Val = W.ShadingPatternValues.Clear,
                    Color = "auto",
                    Fill = value == WdColor.wdColorAutomatic ? "auto" : $"{ole & 0xFF:X2}{(ole >> 8) & 0xFF:X2}{(ole >> 16) & 0xFF:X2}"
                };
            }
        }
    }

    public class Columns : IEnumerable<Column>
    {
        private readonly W.Table _table;

        internal Columns(W.Table table)
        {
            _table = table;
        }

        public int Count => _table.GetFirstChild<W.TableGrid>()?.Elements<W.GridColumn>().Count() ?? 0;

        public Column this[int index] => new Column(_table, index - 1);

        public IEnumerator<Column> GetEnumerator() => Enumerable.Range(0, Count).Select(i => new Column(_table, i)).ToList().GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();

        internal static W.TableWidthUnitValues WidthType(WdPreferredWidthType type)
        {
            return type == WdPreferredWidthType.wdPreferredWidthPercent ? W.TableWidthUnitValues.Pct : W.TableWidthUnitValues.Dxa;
        }

        /// <summary>Percent is kept in fiftieths, points in twentieths.</summary>
        internal static string WidthValue(WdPreferredWidthType type, float value)
        {
            return ((int)Math.Round(value * (type == WdPreferredWidthType.wdPreferredWidthPercent ? 50 : 20))).ToString();
        }

        internal static float FromWidth(OpenXmlElement width)
        {
            var type = width?.GetAttribute("type", width.NamespaceUri).Value;
            var value = width?.GetAttribute("w", width.NamespaceUri).Value;
            return value == null ? 0f : int.Parse(value) / (type == "pct" ? 50f : 20f);
        }
    }

    public class Column
    {
        private readonly W.Table _table;
        private readonly int _index;
        private WdPreferredWidthType _preferredWidthType = WdPreferredWidthType.wdPreferredWidthPoints;

        internal Column(W.Table table, int index)
        {
            _table = table;
            _index = index;
        }

        /// <summary>
        /// A column is the cell at the same position in each row, ignoring grid spans, whereas Word
        /// refuses column access on tables with mixed cell widths.
        /// </summary>
        private IEnumerable<W.TableCell> CellsOfColumn => _table.Elements<W.TableRow>().Select(r => r.Elements<W.TableCell>().ElementAtOrDefault(_index)).Where(c => c != null);

        /// <summary>
        /// As with Table.PreferredWidthType, the value is held only by this Column object, which
        /// Columns[i] creates anew, and is not read from the cells.
        /// </summary>
        public WdPreferredWidthType PreferredWidthType
        {
            get { return _preferredWidthType; }
            set { _preferredWidthType = value; }
        }

        public float PreferredWidth
        {
            get { return Columns.FromWidth(CellsOfColumn.FirstOrDefault()?.TableCellProperties?.TableCellWidth); }
            set
            {
                foreach (var cell in CellsOfColumn)
                {
                    var properties = cell.TableCellProperties ?? cell.PrependChild(new W.TableCellProperties());
                    properties.TableCellWidth = new W.TableCellWidth { Type = Columns.WidthType(_preferredWidthType), Width = Columns.WidthValue(_preferredWidthType, value) };
                }
            }
        }

        public void Delete()
        {
            foreach (var cell in CellsOfColumn.ToList())
            {
                cell.Remove();
            }
            _table.GetFirstChild<W.TableGrid>()?.Elements<W.GridColumn>().ElementAtOrDefault(_index)?.Remove();
        }
    }
}
