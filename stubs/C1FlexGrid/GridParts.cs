// Stand-in for the outside grid library C1.Win.C1FlexGrid, which cannot be had here.
// Rows, columns, styles, the outline tree and the event types: only the members that
// 007_DemoPrintFlexGrid calls, written from those callers.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace C1.Win.C1FlexGrid
{
    public enum AllowMergingEnum { None, RestrictCols }
    public enum AllowDraggingEnum { None, Columns }
    [Flags] public enum TreeStyleFlags { None = 0, Simple = 1 }
    /// <summary>Built-in styles of the subtotal rows: GrandTotal for level -1, SubtotalN for level N.</summary>
    public enum CellStyleEnum { GrandTotal = -1, Subtotal0 = 0, Subtotal1 = 1 }
    public enum AggregateEnum { Clear, Sum }
    [Flags] public enum SortFlags { None = 0, Ascending = 1 }
    [Flags] public enum PrintGridFlags { None = 0, FitToPage = 1, ShowPrintDialog = 2 }
    public enum BorderStyleEnum { Flat, None }
    /// <summary>General puts numbers right and other values left.</summary>
    public enum TextAlignEnum { General, LeftCenter }

    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        public bool Cancel { get; set; }
    }
    public delegate void RowColEventHandler(object sender, RowColEventArgs e);

    public class DragRowColEventArgs : EventArgs
    {
    }
    public delegate void DragRowColEventHandler(object sender, DragRowColEventArgs e);

    public class CellBorder
    {
        public BorderStyleEnum Style { get; set; }
    }

    /// <summary>A named look. Empty colours and a null font are taken from the Normal style.</summary>
    public class CellStyle
    {
        internal CellStyle() { Border = new CellBorder(); WordWrap = true; }
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
        public CellBorder Border { get; private set; }
        public TextAlignEnum TextAlign { get; set; }
        public bool WordWrap { get; set; }
    }

    public class CellStyleCollection
    {
        readonly Dictionary<string, CellStyle> named = new Dictionary<string, CellStyle>();
        readonly Dictionary<CellStyleEnum, CellStyle> builtIn = new Dictionary<CellStyleEnum, CellStyle>();

        internal CellStyleCollection()
        {
            Normal = new CellStyle() { BackColor = SystemColors.Window, ForeColor = SystemColors.WindowText };
            Fixed = new CellStyle() { BackColor = SystemColors.Control, ForeColor = SystemColors.ControlText };
        }
        public CellStyle Normal { get; private set; }
        internal CellStyle Fixed { get; private set; }

        public CellStyle Add(string name)
        {
            var s = new CellStyle();
            named[name] = s;
            return s;
        }
        public CellStyle this[string name]
        {
            get { CellStyle s; return named.TryGetValue(name, out s) ? s : null; }
        }
        public CellStyle this[CellStyleEnum kind]
        {
            get
            {
                CellStyle s;
                if (!builtIn.TryGetValue(kind, out s)) builtIn[kind] = s = new CellStyle();
                return s;
            }
        }
    }

    public class Column
    {
        internal Column() { Width = -1; AllowEditing = true; AllowDragging = true; }
        public string Name { get; set; }
        /// <summary>In pixels; -1 takes the grid's default width.</summary>
        public int Width { get; set; }
        public bool AllowEditing { get; set; }
        public bool AllowMerging { get; set; }
        public bool AllowDragging { get; set; }
        /// <summary>Values set in scrollable rows are converted to this type.</summary>
        public Type DataType { get; set; }
        public string Format { get; set; }
    }

    /// <summary>The outline state of a row. A collapsed node hides the rows below it down to the next node of its level or above.</summary>
    public class Node
    {
        readonly C1FlexGrid grid;
        bool collapsed;
        internal Node(C1FlexGrid grid) { this.grid = grid; }
        public int Level { get; set; }
        public bool Collapsed
        {
            get { return collapsed; }
            set { collapsed = value; grid.Invalidate(); }
        }
    }

    public class Row
    {
        // Cells are kept by column, so moving a column moves its cells with it.
        internal readonly Dictionary<Column, object> Data = new Dictionary<Column, object>();
        internal readonly Dictionary<Column, CellStyle> Styles = new Dictionary<Column, CellStyle>();
        internal CellStyle RowStyle;
        internal bool IsSubtotal;
        internal Row(C1FlexGrid grid) { Node = new Node(grid); }
        public object UserData { get; set; }
        public bool IsNode { get; set; }
        public Node Node { get; private set; }
    }

    public class RowCollection
    {
        internal readonly List<Row> List = new List<Row>();
        readonly C1FlexGrid grid;
        internal RowCollection(C1FlexGrid grid) { this.grid = grid; Fixed = 1; DefaultSize = 17; Count = 50; }
        public int Fixed { get; set; }
        /// <summary>The height of every row, in pixels.</summary>
        public int DefaultSize { get; set; }
        public int Count
        {
            get { return List.Count; }
            set
            {
                while (List.Count > value) List.RemoveAt(List.Count - 1);
                while (List.Count < value) List.Add(new Row(grid));
                grid.Invalidate();
            }
        }
        public Row Add()
        {
            var r = new Row(grid);
            List.Add(r);
            grid.Invalidate();
            return r;
        }
        public Row this[int index] { get { return List[index]; } }
    }

    public class ColumnCollection
    {
        internal readonly List<Column> List = new List<Column>();
        readonly C1FlexGrid grid;
        internal ColumnCollection(C1FlexGrid grid) { this.grid = grid; Fixed = 1; Count = 10; }
        public int Fixed { get; set; }
        public int Count
        {
            get { return List.Count; }
            set
            {
                while (List.Count > value) List.RemoveAt(List.Count - 1);
                while (List.Count < value) List.Add(new Column());
                grid.Invalidate();
            }
        }
        public Column this[int index] { get { return List[index]; } }
    }

    public class GridTree
    {
        readonly C1FlexGrid grid;
        internal GridTree(C1FlexGrid grid) { this.grid = grid; Column = -1; }
        /// <summary>The column that shows the outline; -1 shows none.</summary>
        public int Column { get; set; }
        public TreeStyleFlags Style { get; set; }
        /// <summary>Expands the nodes above the given level and collapses the nodes at it and below.</summary>
        public void Show(int level)
        {
            foreach (Row r in grid.Rows.List)
                if (r.IsNode) r.Node.Collapsed = r.Node.Level >= level;
        }
    }

    /// <summary>What PrintGrid prints through: the document and the header and footer fonts.</summary>
    public class GridPrinter
    {
        internal GridPrinter() { PrintDocument = new System.Drawing.Printing.PrintDocument(); }
        public System.Drawing.Printing.PrintDocument PrintDocument { get; private set; }
        public Font HeaderFont { get; set; }
        public Font FooterFont { get; set; }
    }
}
