// Stand-in for the ComponentOne C1FlexGrid enumerations, event arguments and cell ranges that the
// SMAP6 grids use (part editor, smart installer, debug counters).
using System;

namespace C1.Win.C1FlexGrid
{
    public enum AllowSortingEnum { None, Free }

    public enum AllowDraggingEnum { None, Columns }

    // Cell selects one cell at a time, Row whole rows.
    public enum SelectionModeEnum { Default, Cell, Row }

    public enum CheckEnum { None, Checked, Unchecked }

    [Flags]
    public enum SortFlags { None = 0, Ascending = 1, Descending = 2 }

    // A block of cells; r1/c1 is the cell where the selection starts.
    public struct CellRange
    {
        public int r1, c1, r2, c2;

        public CellRange(int row, int col)
        {
            r1 = r2 = row;
            c1 = c2 = col;
        }
    }

    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col)
        {
            Row = row;
            Col = col;
        }

        public int Row { get; }
        public int Col { get; }
        // Set in BeforeEdit to keep the cell from being edited.
        public bool Cancel { get; set; }
    }

    public delegate void RowColEventHandler(object sender, RowColEventArgs e);

    public class RangeEventArgs : EventArgs
    {
        public RangeEventArgs(CellRange oldRange, CellRange newRange)
        {
            OldRange = oldRange;
            NewRange = newRange;
        }

        public CellRange OldRange { get; }
        public CellRange NewRange { get; }
    }

    public delegate void RangeEventHandler(object sender, RangeEventArgs e);
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D }
}
