// Stand-in for the ComponentOne C1FlexGrid control, over the WinForms DataGridView: bound to a
// DataTable (edits go into its rows) or filled by code; columns from the designer's ColumnInfo
// string; cells edited by the grid itself (text box, drop-down list or combo box from the
// column's ComboList, check boxes toggled) with BeforeEdit/AfterEdit around each edit.
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using C1.Win.C1FlexGrid.Util.BaseControls;

namespace C1.Win.C1FlexGrid
{
    public class C1FlexGrid : DataGridView
    {
        public event RowColEventHandler BeforeEdit;
        public event RowColEventHandler AfterEdit;
        public event RangeEventHandler AfterRowColChange;

        readonly RowCollection rows;
        readonly ColumnCollection cols;
        CellStyleCollection styles;
        object dataSource;
        string columnInfo, styleInfo;
        bool extendLastCol;
        AllowSortingEnum allowSorting = AllowSortingEnum.Free;
        SelectionModeEnum selectionMode = SelectionModeEnum.Default;
        BorderStyleEnum borderStyle = BorderStyleEnum.Fixed3D;
        int lastRow = -1, lastCol = -1;
        Control editor;
        int editRow, editCol;

        public C1FlexGrid()
        {
            rows = new RowCollection(this);
            cols = new ColumnCollection(this);
            Styles = new CellStyleCollection("");
            // Cells are edited only through StartEditing, so that BeforeEdit can refuse an edit.
            base.ReadOnly = true;
            EditMode = DataGridViewEditMode.EditProgrammatically;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            RowHeadersVisible = false;
            MultiSelect = false;
        }

        internal DataGridViewRowCollection BaseRows => base.Rows;

        public new RowCollection Rows => rows;

        public ColumnCollection Cols => cols;

        public CellStyleCollection Styles
        {
            get { return styles; }
            set
            {
                if (styles != null) styles.Changed -= StylesChanged;
                styles = value ?? new CellStyleCollection("");
                styles.Changed += StylesChanged;
                Invalidate();
            }
        }

        void StylesChanged(object sender, EventArgs e) => Invalidate();

        // Named styles in the CellStyleCollection form, added to Styles.
        public string StyleInfo
        {
            get { return styleInfo; }
            set { styleInfo = value; styles.Parse(value); }
        }

        // "count,...,Columns:0{Name:"a";Caption:"A";Width:50;DataType:System.Boolean;Visible:False;
        // AllowEditing:False;Format:"Yes;No";}<TAB>1{...}": the first number is the column count;
        // the numbers after it are read past. Makes the columns of an unbound grid.
        public string ColumnInfo
        {
            get { return columnInfo; }
            set
            {
                columnInfo = value;
                if (string.IsNullOrEmpty(value) || dataSource != null) return;
                int p = value.IndexOf("Columns:", StringComparison.Ordinal);
                int count = int.Parse(value.Split(',')[0], CultureInfo.InvariantCulture);
                var info = new System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>>();
                if (p >= 0)
                    foreach (var block in InfoParser.Blocks(value.Substring(p + 8))) info[block.Key] = block.Value;
                FinishEditing(true);
                base.Rows.Clear();
                Columns.Clear();
                for (int i = 0; i < count; i++)
                {
                    System.Collections.Generic.Dictionary<string, string> e;
                    info.TryGetValue(i.ToString(CultureInfo.InvariantCulture), out e);
                    AddColumn(e ?? new System.Collections.Generic.Dictionary<string, string>());
                }
                FitLastColumn();
            }
        }

        void AddColumn(System.Collections.Generic.IDictionary<string, string> e)
        {
            string s;
            Type type = e.TryGetValue("DataType", out s) ? Type.GetType(s, false) : null;
            DataGridViewColumn dc = type == typeof(bool) ? (DataGridViewColumn)new DataGridViewCheckBoxColumn() : new DataGridViewTextBoxColumn();
            if (e.TryGetValue("Name", out s)) dc.Name = s;
            dc.HeaderText = e.TryGetValue("Caption", out s) ? s : dc.Name;
            Columns.Add(dc);
            Column col = cols.Get(dc);
            if (type != null) col.DataType = type;
            if (e.TryGetValue("Width", out s)) col.Width = int.Parse(s, CultureInfo.InvariantCulture);
            if (e.TryGetValue("Visible", out s)) dc.Visible = bool.Parse(s);
            if (e.TryGetValue("AllowEditing", out s)) col.AllowEditing = bool.Parse(s);
            if (e.TryGetValue("Format", out s)) col.Format = s;
            if (e.TryGetValue("ComboList", out s)) col.ComboList = s;
        }

        // A DataTable (or DataView) whose rows the grid shows; its columns replace those of
        // ColumnInfo. Edits are written into the data rows.
        public new object DataSource
        {
            get { return dataSource; }
            set
            {
                FinishEditing(true);
                dataSource = value;
                BoundStyles.Clear();
                ResetRowCol();
                base.DataSource = null;
                Columns.Clear();
                if (value != null && BindingContext == null) BindingContext = new BindingContext();
                // The grid makes the columns itself, so a rebinding keeps their settings.
                DataTable dt = BoundTable;
                AutoGenerateColumns = dt == null;
                if (dt != null)
                    foreach (DataColumn dc in dt.Columns)
                    {
                        DataGridViewColumn c = dc.DataType == typeof(bool) ? (DataGridViewColumn)new DataGridViewCheckBoxColumn() : new DataGridViewTextBoxColumn();
                        c.Name = c.DataPropertyName = c.HeaderText = dc.ColumnName;
                        c.ValueType = dc.DataType;
                        Columns.Add(c);
                    }
                base.DataSource = value;
                FitLastColumn();
            }
        }

        internal readonly System.Collections.Generic.Dictionary<DataRow, CellStyle> BoundStyles = new System.Collections.Generic.Dictionary<DataRow, CellStyle>();

        internal DataTable BoundTable => dataSource as DataTable ?? (dataSource as DataView)?.Table;

        public bool AllowEditing { get; set; } = true;

        public bool AllowAddNew
        {
            get { return AllowUserToAddRows; }
            set { AllowUserToAddRows = value; }
        }

        /// <summary>
        /// In this stub any value other than None gives DataGridView's automatic header-click
        /// sorting. C1FlexGrid's sorting modes differ in how many columns can sort and where the
        /// selection goes afterwards.
        /// </summary>
        public AllowSortingEnum AllowSorting
        {
            get { return allowSorting; }
            set
            {
                allowSorting = value;
                foreach (DataGridViewColumn c in Columns) SetSortMode(c);
            }
        }

        /// <summary>
        /// Any value other than None enables column dragging only, and then the getter reads back
        /// Columns. In C1FlexGrid, the row and both-ways settings also let rows be dragged.
        /// </summary>
        public AllowDraggingEnum AllowDragging
        {
            get { return AllowUserToOrderColumns ? AllowDraggingEnum.Columns : AllowDraggingEnum.None; }
            set { AllowUserToOrderColumns = value != AllowDraggingEnum.None; }
        }

        public new BorderStyleEnum BorderStyle
        {
            get { return borderStyle; }
            set
            {
                borderStyle = value;
                base.BorderStyle = value == BorderStyleEnum.None ? System.Windows.Forms.BorderStyle.None
                    : value == BorderStyleEnum.FixedSingle ? System.Windows.Forms.BorderStyle.FixedSingle : System.Windows.Forms.BorderStyle.Fixed3D;
            }
        }

        /// <summary>
        /// Every mode other than Row selects one cell here, since MultiSelect is off. C1FlexGrid's
        /// other modes select cell ranges, columns or several rows.
        /// </summary>
        public new SelectionModeEnum SelectionMode
        {
            get { return selectionMode; }
            set
            {
                selectionMode = value;
                base.SelectionMode = value == SelectionModeEnum.Row ? DataGridViewSelectionMode.FullRowSelect : DataGridViewSelectionMode.CellSelect;
            }
        }

        // The last visible column takes up the width left over.
        public bool ExtendLastCol
        {
            get { return extendLastCol; }
            set { extendLastCol = value; FitLastColumn(); }
        }

        bool fitting;
        internal void FitLastColumn()
        {
            if (fitting || !extendLastCol) return;
            DataGridViewColumn last = null;
            int used = 0;
            foreach (DataGridViewColumn c in Columns)
                if (c.Visible)
                {
                    if (last != null) used += last.Width;
                    last = c;
                }
            if (last == null) return;
            int w = ClientSize.Width - used - 2 - (VerticalScrollBar.Visible ? VerticalScrollBar.Width : 0);
            fitting = true;
            try
            {
                if (w > last.MinimumWidth) last.Width = w;
            }
            finally
            {
                fitting = false;
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            FitLastColumn();
        }

        protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnWidthChanged(e);
            FitLastColumn();
        }

        void SetSortMode(DataGridViewColumn c)
        {
            c.SortMode = allowSorting == AllowSortingEnum.None ? DataGridViewColumnSortMode.NotSortable : DataGridViewColumnSortMode.Automatic;
        }

        protected override void OnColumnAdded(DataGridViewColumnEventArgs e)
        {
            base.OnColumnAdded(e);
            SetSortMode(e.Column);
        }

        // Current cell; -1 when there is none.
        public int Row
        {
            get { return CurrentCell == null ? -1 : CurrentCell.RowIndex + rows.Fixed; }
            set { Select(value, Math.Max(Col, 0)); }
        }

        public int Col
        {
            get { return CurrentCell == null ? -1 : CurrentCell.ColumnIndex; }
            set { Select(Row, value); }
        }

        // Single selection: the selected row is the current row.
        public int RowSel => Row;

        // Makes the cell current; a row outside the data rows clears the selection.
        public void Select(int row, int col)
        {
            FinishEditing(true);
            if (row < rows.Fixed || row >= rows.Count || Columns.Count == 0)
            {
                CurrentCell = null;
                ClearSelection();
                return;
            }
            DataGridViewColumn c = col >= 0 && col < Columns.Count && Columns[col].Visible ? Columns[col]
                : Columns.GetFirstColumn(DataGridViewElementStates.Visible);
            if (c == null) return;
            CurrentCell = base.Rows[row - rows.Fixed].Cells[c.Index];
        }

        // Moves the current cell off a column about to be hidden, to the nearest visible column.
        internal void MoveOffColumn(int col)
        {
            int row = Row;
            for (int d = 1; d < Columns.Count; d++)
                foreach (int c in new[] { col + d, col - d })
                    if (c >= 0 && c < Columns.Count && Columns[c].Visible)
                    {
                        CurrentCell = base.Rows[row - rows.Fixed].Cells[c];
                        return;
                    }
            CurrentCell = null;
        }

        // After the rows are replaced, the next current cell counts as a move from no cell.
        internal void ResetRowCol()
        {
            lastRow = lastCol = -1;
        }

        protected override void OnCurrentCellChanged(EventArgs e)
        {
            base.OnCurrentCellChanged(e);
            // The data view being rebuilt takes the current cell away for a moment; that is no move.
            if (CurrentCell == null) return;
            // A rebuilt view may put the current cell in a hidden column.
            if (!Columns[CurrentCell.ColumnIndex].Visible) { MoveOffColumn(CurrentCell.ColumnIndex); return; }
            int r = Row, c = Col;
            if (r == lastRow && c == lastCol) return;
            var args = new RangeEventArgs(new CellRange(lastRow, lastCol), new CellRange(r, c));
            lastRow = r;
            lastCol = c;
            AfterRowColChange?.Invoke(this, args);
        }

        // Cell value; Nothing for an empty cell. Row 0 holds the captions.
        public new object this[int row, int col]
        {
            get
            {
                if (row < rows.Fixed) return Columns[col].HeaderText;
                DataGridViewRow r = base.Rows[row - rows.Fixed];
                DataRow dr = (r.DataBoundItem as DataRowView)?.Row;
                return C1.Win.C1FlexGrid.Row.Cell(dr != null ? dr[Columns[col].DataPropertyName] : r.Cells[col].Value);
            }
            set
            {
                if (row < rows.Fixed) { Columns[col].HeaderText = Convert.ToString(value); return; }
                DataGridViewRow r = base.Rows[row - rows.Fixed];
                DataRow dr = (r.DataBoundItem as DataRowView)?.Row;
                if (dr != null) dr[Columns[col].DataPropertyName] = value ?? DBNull.Value;
                else r.Cells[col].Value = value;
            }
        }

        public void BeginInit() => ((ISupportInitialize)this).BeginInit();

        public void EndInit() => ((ISupportInitialize)this).EndInit();

        public void SetCellCheck(int row, int col, CheckEnum check)
        {
            if (dataSource != null) { this[row, col] = check == CheckEnum.Checked; return; }
            DataGridViewRow r = base.Rows[row - rows.Fixed];
            if (!(r.Cells[col] is DataGridViewCheckBoxCell)) r.Cells[col] = new DataGridViewCheckBoxCell();
            r.Cells[col].Value = check == CheckEnum.Checked;
        }

        public CheckEnum GetCellCheck(int row, int col)
        {
            if (!IsCheckCell(row, col)) return CheckEnum.None;
            return this[row, col] is bool && (bool)this[row, col] ? CheckEnum.Checked : CheckEnum.Unchecked;
        }

        bool IsCheckCell(int row, int col) => base.Rows[row - rows.Fixed].Cells[col] is DataGridViewCheckBoxCell;

        // An image drawn at the left of the cell.
        public void SetCellImage(int row, int col, Image image)
        {
            base.Rows[row - rows.Fixed].Cells[col].Tag = image;
            InvalidateCell(col, row - rows.Fixed);
        }

        // First row from rowStart whose cell in col shows the whole value; -1 when none does.
        public int FindRow(object value, int rowStart, int col, bool caseSensitive)
        {
            string s = Convert.ToString(value);
            for (int r = Math.Max(rowStart, rows.Fixed); r < rows.Count; r++)
                if (string.Equals(Convert.ToString(this[r, col]), s, caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase))
                    return r;
            return -1;
        }

        public Column SortColumn => SortedColumn == null ? null : cols.Get(SortedColumn);

        public void Sort(SortFlags order, int col)
        {
            if (order == SortFlags.None) return;
            FinishEditing(true);
            Sort(Columns[col], (order & SortFlags.Descending) != 0 ? ListSortDirection.Descending : ListSortDirection.Ascending);
        }

        /// <summary>
        /// Only the back colour, fore colour and font are used, and only from the row's style or
        /// "Normal". C1FlexGrid also applies column and cell styles and a style's alignment,
        /// borders and margins.
        /// </summary>
        protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            base.OnCellFormatting(e);
            if (e.RowIndex < 0 || e.RowIndex >= base.Rows.Count) return;
            CellStyle cs = (base.Rows[e.RowIndex].Tag as Row)?.Style ?? styles["Normal"];
            if (cs == null) return;
            if (!cs.BackColor.IsEmpty) e.CellStyle.BackColor = cs.BackColor;
            if (!cs.ForeColor.IsEmpty) e.CellStyle.ForeColor = cs.ForeColor;
            if (cs.Font != null) e.CellStyle.Font = cs.Font;
        }

        /// <summary>
        /// A cell with an image is painted with the image alone: Handled is set, so the cell's text
        /// is not drawn. C1FlexGrid shows the image beside the cell's text.
        /// </summary>
        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            base.OnCellPainting(e);
            if (e.Handled || e.RowIndex < 0 || e.ColumnIndex < 0) return;
            var img = base.Rows[e.RowIndex].Cells[e.ColumnIndex].Tag as Image;
            if (img == null) return;
            e.PaintBackground(e.CellBounds, (e.State & DataGridViewElementStates.Selected) != 0);
            int h = Math.Min(img.Height, e.CellBounds.Height - 2);
            int w = img.Height > 0 ? img.Width * h / img.Height : 0;
            e.Graphics.DrawImage(img, e.CellBounds.X + 2, e.CellBounds.Y + (e.CellBounds.Height - h) / 2, w, h);
            e.Handled = true;
        }

        #region Editing

        // The control editing the current cell, Nothing when no cell is being edited.
        public Control Editor => editor;

        // Raises BeforeEdit and, unless it is cancelled, toggles a check box cell (then raises
        // AfterEdit) or opens the cell editor. False when the cell can't be edited.
        public bool StartEditing(int row, int col) => StartEditing(row, col, null);

        bool StartEditing(int row, int col, string typed)
        {
            FinishEditing(true);
            if (!AllowEditing || row < rows.Fixed || row >= rows.Count || col < 0 || col >= Columns.Count) return false;
            Column column = cols[col];
            if (!column.AllowEditing || !column.Visible || !rows[row].AllowEditing) return false;
            Select(row, col);
            var e = new RowColEventArgs(row, col);
            BeforeEdit?.Invoke(this, e);
            if (e.Cancel) return false;

            if (IsCheckCell(row, col))
            {
                this[row, col] = !(this[row, col] is bool && (bool)this[row, col]);
                AfterEdit?.Invoke(this, new RowColEventArgs(row, col));
                return true;
            }

            object value = this[row, col];
            string text = value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
            string list = column.ComboList ?? "";
            Control ed;
            if (list.Length == 0)
            {
                ed = new EditBox { Text = typed ?? text };
            }
            else
            {
                var cb = new EditCombo { DropDownStyle = list.StartsWith("|", StringComparison.Ordinal) ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList };
                foreach (string item in list.Split('|'))
                    if (item.Length > 0) cb.Items.Add(item);
                if (cb.DropDownStyle == ComboBoxStyle.DropDown) cb.Text = text;
                else cb.SelectedIndex = cb.Items.IndexOf(text);
                cb.SelectionChangeCommitted += (s, a) => FinishEditing(false);
                ed = cb;
            }
            editRow = row;
            editCol = col;
            editor = ed;
            ed.Bounds = GetCellDisplayRectangle(col, row - rows.Fixed, false);
            ed.KeyDown += EditorKeyDown;
            ed.Leave += (s, a) => { if (editor == s) FinishEditing(true); };
            Controls.Add(ed);
            ed.Focus();
            var tb = ed as TextBox;
            if (tb != null) tb.SelectionStart = tb.Text.Length;
            return true;
        }

        void EditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter) FinishEditing(false);
            else if (e.KeyCode == Keys.Escape) CloseEditor(editor);
            else return;
            e.Handled = true;
            e.SuppressKeyPress = true;
            Focus();
        }

        // Writes the editor's text into the cell and raises AfterEdit. Text that does not fit the
        // column's type keeps the editor open, or with force is dropped.
        public void FinishEditing(bool force)
        {
            Control ed = editor;
            if (ed == null) return;
            var cb = ed as ComboBox;
            string text = cb != null && cb.DropDownStyle == ComboBoxStyle.DropDownList ? cb.SelectedItem as string : ed.Text;
            if (text == null) { CloseEditor(ed); return; }
            object value;
            try
            {
                value = ToType(text, cols[editCol].DataType);
            }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException)
            {
                if (force) CloseEditor(ed);
                return;
            }
            CloseEditor(ed);
            this[editRow, editCol] = value;
            AfterEdit?.Invoke(this, new RowColEventArgs(editRow, editCol));
        }

        void CloseEditor(Control ed)
        {
            if (ed == null) return;
            editor = null;
            Controls.Remove(ed);
            ed.Dispose();
        }

        static object ToType(string text, Type type)
        {
            if (type == null || type == typeof(string) || type == typeof(object)) return text;
            if (text.Length == 0) return null;
            return Convert.ChangeType(text, type, CultureInfo.CurrentCulture);
        }

        protected override void OnCellDoubleClick(DataGridViewCellEventArgs e)
        {
            base.OnCellDoubleClick(e);
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && !IsCheckCell(e.RowIndex + rows.Fixed, e.ColumnIndex))
                StartEditing(e.RowIndex + rows.Fixed, e.ColumnIndex);
        }

        protected override void OnCellMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnCellMouseClick(e);
            if (e.Button == MouseButtons.Left && e.RowIndex >= 0 && e.ColumnIndex >= 0 && IsCheckCell(e.RowIndex + rows.Fixed, e.ColumnIndex))
                StartEditing(e.RowIndex + rows.Fixed, e.ColumnIndex);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (editor == null && Row >= rows.Fixed && (e.KeyCode == Keys.F2 || (e.KeyCode == Keys.Space && IsCheckCell(Row, Col))))
            {
                StartEditing(Row, Col);
                e.Handled = true;
                return;
            }
            base.OnKeyDown(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (editor != null || e.Handled || char.IsControl(e.KeyChar) || Row < rows.Fixed || IsCheckCell(Row, Col)) return;
            e.Handled = StartEditing(Row, Col, e.KeyChar.ToString());
        }

        protected override void OnScroll(ScrollEventArgs e)
        {
            FinishEditing(true);
            base.OnScroll(e);
        }

        // Enter and Escape reach the editor instead of the form's default buttons.
        sealed class EditBox : TextBox
        {
            protected override bool IsInputKey(Keys keyData) => keyData == Keys.Enter || keyData == Keys.Escape || base.IsInputKey(keyData);
        }

        sealed class EditCombo : ComboBox
        {
            protected override bool IsInputKey(Keys keyData) => keyData == Keys.Enter || keyData == Keys.Escape || base.IsInputKey(keyData);
        }

        #endregion
    }
}
