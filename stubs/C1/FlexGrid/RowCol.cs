// Stand-in for the ComponentOne C1FlexGrid rows and columns (Row, Column and their collections).
// Grid row 0 is the fixed header row; grid row n is DataGridView row n-1. Grid columns are the
// DataGridView columns, none of them fixed.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public abstract class RowCol
    {
        public abstract int Index { get; }
        public abstract bool Visible { get; set; }
        public bool AllowEditing { get; set; } = true;
        // Choices for the cell editor: "a|b" gives a drop-down list, "|a|b" a combo box that also
        // takes typed text, "" a text box.
        public string ComboList { get; set; } = "";
    }

    public class Row : RowCol
    {
        readonly C1FlexGrid grid;
        readonly DataGridViewRow row;   // Nothing for the header row

        internal Row(C1FlexGrid grid, DataGridViewRow row)
        {
            this.grid = grid;
            this.row = row;
        }

        public override int Index => row == null ? 0 : row.Index + grid.Rows.Fixed;

        public override bool Visible
        {
            get { return row == null ? grid.ColumnHeadersVisible : row.Visible; }
            set { if (row == null) grid.ColumnHeadersVisible = value; else row.Visible = value; }
        }

        // Style of the whole row; Nothing means the grid's Normal style. In a bound grid the style
        // stays with the data row when the view is rebuilt.
        CellStyle style;
        public CellStyle Style
        {
            get
            {
                DataRow dr = DataRow;
                CellStyle cs;
                if (dr != null) return grid.BoundStyles.TryGetValue(dr, out cs) ? cs : null;
                return style;
            }
            set
            {
                DataRow dr = DataRow;
                if (dr != null) grid.BoundStyles[dr] = value;
                else style = value;
                if (row != null && row.Index >= 0) grid.InvalidateRow(row.Index);
            }
        }

        public int HeightDisplay => row == null ? grid.ColumnHeadersHeight : row.Height;

        public object this[int col]
        {
            get { return grid[Index, col]; }
            set { grid[Index, col] = value; }
        }

        // In a bound grid the name is that of the data column; otherwise of the grid column.
        public object this[string colName]
        {
            get
            {
                DataRow dr = DataRow;
                if (dr != null) return Cell(dr[colName]);
                return grid[Index, grid.Cols[colName].Index];
            }
            set
            {
                DataRow dr = DataRow;
                if (dr != null) dr[colName] = value ?? DBNull.Value;
                else grid[Index, grid.Cols[colName].Index] = value;
            }
        }

        internal DataRow DataRow => (row?.DataBoundItem as DataRowView)?.Row;

        internal static object Cell(object value) => value is DBNull ? null : value;
    }

    public class Column : RowCol
    {
        readonly C1FlexGrid grid;
        internal readonly DataGridViewColumn col;
        Type dataType;

        internal Column(C1FlexGrid grid, DataGridViewColumn col)
        {
            this.grid = grid;
            this.col = col;
        }

        public override int Index => col.Index;

        public override bool Visible
        {
            get { return col.Visible; }
            set
            {
                if (col.Visible == value) return;
                grid.FinishEditing(true);
                if (!value && grid.CurrentCell != null && grid.CurrentCell.ColumnIndex == col.Index) grid.MoveOffColumn(col.Index);
                col.Visible = value;
                grid.FitLastColumn();
            }
        }

        // In a bound grid the name of the data column.
        public string Name
        {
            get { return string.IsNullOrEmpty(col.Name) ? col.DataPropertyName : col.Name; }
            set { col.Name = value; }
        }

        public string Caption
        {
            get { return col.HeaderText; }
            set { col.HeaderText = value; }
        }

        public int Width
        {
            get { return col.Width; }
            set { col.Width = Math.Max(value, col.MinimumWidth); }
        }

        public Type DataType
        {
            get
            {
                DataTable dt = grid.BoundTable;
                if (dt != null && dt.Columns.Contains(col.DataPropertyName)) return dt.Columns[col.DataPropertyName].DataType;
                return dataType ?? col.ValueType;
            }
            set { dataType = value; col.ValueType = value; }
        }

        // Display format of the cell values.
        public string Format
        {
            get { return col.DefaultCellStyle.Format; }
            set { col.DefaultCellStyle.Format = value; }
        }

        /// <summary>
        /// Read-only in this stub, whereas C1FlexGrid's Column.Sort can also be set.
        /// </summary>
        public SortFlags Sort
        {
            get
            {
                if (grid.SortedColumn != col) return SortFlags.None;
                return grid.SortOrder == SortOrder.Descending ? SortFlags.Descending : SortFlags.Ascending;
            }
        }
    }

    public class RowCollection : IEnumerable
    {
        readonly C1FlexGrid grid;
        Row header;

        internal RowCollection(C1FlexGrid grid)
        {
            this.grid = grid;
        }

        DataGridViewRowCollection Base => grid.BaseRows;

        // The header row.
        public int Fixed => 1;

        // Header row included. An unbound grid grows or shrinks to the count; a bound grid has one
        // row per data row.
        public int Count
        {
            get { return Base.Count + Fixed; }
            set
            {
                if (grid.DataSource != null) return;
                grid.FinishEditing(true);
                int n = Math.Max(value - Fixed, 0);
                if (n == 0)
                {
                    Base.Clear();
                    grid.ResetRowCol();
                }
                while (Base.Count > n) Base.RemoveAt(Base.Count - 1);
                if (Base.Count < n) Base.Add(n - Base.Count);
            }
        }

        public int DefaultSize
        {
            get { return grid.RowTemplate.Height; }
            set { grid.RowTemplate.Height = value; }
        }

        public int MinSize
        {
            get { return grid.RowTemplate.MinimumHeight; }
            set
            {
                grid.RowTemplate.MinimumHeight = Math.Max(value, 2);
                if (grid.RowTemplate.Height < value) grid.RowTemplate.Height = value;
                foreach (DataGridViewRow r in Base) if (r.Height < value) r.Height = value;
            }
        }

        int maxSize;
        public int MaxSize
        {
            get { return maxSize; }
            set
            {
                maxSize = value;
                if (value <= 0) return;
                if (grid.RowTemplate.Height > value) grid.RowTemplate.Height = value;
                foreach (DataGridViewRow r in Base) if (r.Height > value) r.Height = value;
            }
        }

        public Row this[int index]
        {
            get
            {
                if (index < Fixed) return header ?? (header = new Row(grid, null));
                DataGridViewRow r = Base[index - Fixed];
                var row = r.Tag as Row;
                if (row == null) r.Tag = row = new Row(grid, r);
                return row;
            }
        }

        // Adds an empty row at the end (unbound grid).
        public Row Add()
        {
            grid.FinishEditing(true);
            return this[Base.Add() + Fixed];
        }

        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }
    }

    public class ColumnCollection : IEnumerable
    {
        readonly C1FlexGrid grid;

        internal ColumnCollection(C1FlexGrid grid)
        {
            this.grid = grid;
        }

        /// <summary>
        /// Read-only in this stub, whereas in C1FlexGrid setting Cols.Count adds or removes
        /// columns.
        /// </summary>
        public int Count => grid.Columns.Count;

        /// <summary>
        /// Always 0 in this stub, whereas C1FlexGrid's Cols.Fixed can be set to give the grid fixed
        /// columns.
        /// </summary>
        public int Fixed => 0;

        public Column this[int index] => Get(grid.Columns[index]);

        public Column this[string name]
        {
            get
            {
                foreach (DataGridViewColumn c in grid.Columns)
                    if (string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) || string.Equals(c.DataPropertyName, name, StringComparison.OrdinalIgnoreCase))
                        return Get(c);
                throw new ArgumentException("The grid has no column '" + name + "'.");
            }
        }

        internal Column Get(DataGridViewColumn c)
        {
            var col = c.Tag as Column;
            if (col == null) c.Tag = col = new Column(grid, c);
            return col;
        }

        public IEnumerator GetEnumerator()
        {
            var list = new List<Column>();
            foreach (DataGridViewColumn c in grid.Columns) list.Add(Get(c));
            return list.GetEnumerator();
        }
    }
}
