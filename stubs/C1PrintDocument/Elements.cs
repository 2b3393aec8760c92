// Stand-in for the C1.C1PrintDocument library (not available here): render objects and table parts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace C1.C1PrintDocument
{
    public class DocumentElement
    {
        internal readonly C1PrintDocument Doc;
        C1DocStyle _style, _styleTableCell;

        internal DocumentElement(C1PrintDocument doc)
        {
            Doc = doc;
            WidthUnit = new Unit(0, doc.DefaultUnit);
            HeightUnit = new Unit(0, doc.DefaultUnit);
            AutoWidth = true;
            AutoHeight = true;
        }

        public C1DocStyle Style { get { return _style ?? (_style = new C1DocStyle(Doc, null, false)); } }
        public C1DocStyle StyleTableCell
        {
            get { return _styleTableCell ?? (_styleTableCell = new C1DocStyle(Doc, null, false)); }
            set { _styleTableCell = value; }
        }
        internal C1DocStyle StyleIfMade { get { return _style; } }
        internal C1DocStyle StyleTableCellIfMade { get { return _styleTableCell; } }

        public Unit WidthUnit { get; set; }
        public Unit HeightUnit { get; set; }
        public bool AutoWidth { get; set; }
        public bool AutoHeight { get; set; }

        public double Width
        {
            get { return Doc.FromPoints(WidthUnit.ToPoints(0)); }
            set { WidthUnit = new Unit(value, Doc.DefaultUnit); AutoWidth = false; }
        }

        public double Height
        {
            get { return Doc.FromPoints(HeightUnit.ToPoints(0)); }
            set { HeightUnit = new Unit(value, Doc.DefaultUnit); AutoHeight = false; }
        }

        /// <summary>The set width in points, a percentage taken of basis; 0 when automatic.</summary>
        internal float FixedWidth(float basis) { return AutoWidth ? 0 : (float)WidthUnit.ToPoints(basis); }
        internal float FixedHeight(float basis) { return AutoHeight ? 0 : (float)HeightUnit.ToPoints(basis); }
    }

    /// <summary>An element that holds a render object (page header and footer, table cells).</summary>
    public class DocumentElementWithRO : DocumentElement
    {
        internal DocumentElementWithRO(C1PrintDocument doc) : base(doc) { }
        public RenderObject RenderObject { get; set; }
        public RenderText RenderText
        {
            get
            {
                RenderText rt = RenderObject as RenderText;
                if (rt == null) { rt = new RenderText(Doc); RenderObject = rt; }
                return rt;
            }
        }
    }

    public abstract class RenderObject : DocumentElement
    {
        protected RenderObject(C1PrintDocument doc) : base(doc) { }
    }

    public class RenderText : RenderObject
    {
        public RenderText(C1PrintDocument doc) : base(doc) { Text = ""; }
        public string Text { get; set; }
    }

    public class RenderImage : RenderObject
    {
        public RenderImage(C1PrintDocument doc) : base(doc) { }
        public Image Image { get; set; }
    }

    public class RenderPolygon : RenderObject
    {
        public RenderPolygon(C1PrintDocument doc) : base(doc) { Points = new UnitPointCollection(); }
        public UnitPointCollection Points { get; private set; }
        internal virtual bool Closed { get { return true; } }
    }

    public class RenderPolyline : RenderPolygon
    {
        public RenderPolyline(C1PrintDocument doc) : base(doc) { }
        internal override bool Closed { get { return false; } }
    }

    public class RenderTable : RenderObject
    {
        public RenderTable(C1PrintDocument doc) : base(doc)
        {
            Header = new TableBand(this);
            Body = new TableBand(this);
            Footer = new TableBand(this);
            Columns = new TableColumnCollection(this);
            Style.Borders.All = new LineDef(Color.Black, 0.5);
            Header.Reprint = true;
        }
        public TableBand Header { get; private set; }
        public TableBand Body { get; private set; }
        public TableBand Footer { get; private set; }
        public TableColumnCollection Columns { get; private set; }
        /// <summary>The highest a row may grow, in points (0: no limit).</summary>
        internal float MaxRowHeightPt;
        internal IEnumerable<TableBand> Bands { get { yield return Header; yield return Body; yield return Footer; } }

        /// <summary>Raised for each cell once it is placed on a page, while that page is the current one.</summary>
        public event TableCellRenderedEventHandler CellRendered;
        internal void OnCellRendered(TableCellRenderedEventArgs e) { if (CellRendered != null) CellRendered(this, e); }
    }

    public class TableCellRenderedEventArgs : EventArgs
    {
        internal TableCellRenderedEventArgs(TableBand band, int row, int column, string text, RectangleF area)
        {
            Band = band; Row = row; Column = column; Text = text; Area = area;
        }
        public TableBand Band { get; private set; }
        /// <summary>The row in its band and the column, counting from 0.</summary>
        public int Row { get; private set; }
        public int Column { get; private set; }
        public string Text { get; private set; }
        /// <summary>The cell's area in the document's default unit, from the top left of the page's printable area.</summary>
        public RectangleF Area { get; private set; }
    }

    public delegate void TableCellRenderedEventHandler(object sender, TableCellRenderedEventArgs e);

    public class TableCell : DocumentElementWithRO
    {
        internal TableCell(C1PrintDocument doc) : base(doc) { SpanRows = 1; SpanColumns = 1; }
        public int SpanRows { get; set; }
        public int SpanColumns { get; set; }
    }

    public class TableRow : DocumentElement
    {
        internal readonly List<TableCell> Cells = new List<TableCell>();
        internal TableRow(C1PrintDocument doc) : base(doc) { CanSplit = false; }
        public bool CanSplit { get; set; }
        /// <summary>A header row that a reprinted header leaves out on later pages.</summary>
        internal bool Once;
    }

    public class TableColumn : DocumentElement
    {
        internal TableColumn(C1PrintDocument doc) : base(doc) { }
    }

    public class TableBand : DocumentElement
    {
        internal readonly RenderTable Table;
        internal TableBand(RenderTable table) : base(table.Doc) { Table = table; Rows = new TableRowCollection(table.Doc); }
        public TableRowCollection Rows { get; private set; }
        public bool Reprint { get; set; }

        /// <summary>The cell at row, column; rows, columns and the cell are made when missing.</summary>
        public TableCell Cell(int row, int col)
        {
            while (Rows.Count <= row) Rows.Add();
            while (Table.Columns.Count <= col) Table.Columns.Add();
            List<TableCell> cells = Rows[row].Cells;
            while (cells.Count <= col) cells.Add(null);
            return cells[col] ?? (cells[col] = new TableCell(Doc));
        }
    }

    public abstract class ElementCollection<T> : IEnumerable where T : DocumentElement
    {
        internal readonly List<T> Items = new List<T>();
        internal readonly C1PrintDocument Doc;
        internal ElementCollection(C1PrintDocument doc) { Doc = doc; }
        protected abstract T Make();
        protected virtual void Inserted(int index) { }
        protected virtual void Removed(int index) { }

        public T this[int index] { get { return Items[index]; } }
        public int Count { get { return Items.Count; } }
        public T Add() { T t = Make(); Items.Add(t); return t; }
        public void AddSome(int count) { for (int i = 0; i < count; i++) Add(); }
        public T Insert(int index) { T t = Make(); Items.Insert(index, t); Inserted(index); return t; }
        public void RemoveAt(int index) { Items.RemoveAt(index); Removed(index); }
        public void Clear() { for (int i = Items.Count - 1; i >= 0; i--) RemoveAt(i); }
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class TableRowCollection : ElementCollection<TableRow>
    {
        internal TableRowCollection(C1PrintDocument doc) : base(doc) { }
        protected override TableRow Make() { return new TableRow(Doc); }
    }

    public class TableColumnCollection : ElementCollection<TableColumn>
    {
        readonly RenderTable _table;
        internal TableColumnCollection(RenderTable table) : base(table.Doc) { _table = table; }
        protected override TableColumn Make() { return new TableColumn(Doc); }

        protected override void Inserted(int index)
        {
            foreach (TableBand band in _table.Bands)
                foreach (TableRow row in band.Rows)
                    if (row.Cells.Count > index) row.Cells.Insert(index, null);
        }

        protected override void Removed(int index)
        {
            foreach (TableBand band in _table.Bands)
                foreach (TableRow row in band.Rows)
                    if (row.Cells.Count > index) row.Cells.RemoveAt(index);
        }
    }

    public class MeasureInfo
    {
        internal MeasureInfo(RectangleF area) { RenderedArea = area; }
        /// <summary>The area in the document's default unit, from the top left of the page's printable area.</summary>
        public RectangleF RenderedArea { get; private set; }
        public double Width { get { return RenderedArea.Width; } }
        public double Height { get { return RenderedArea.Height; } }
    }

    public class NewPageStartedEventArgs : EventArgs
    {
        internal NewPageStartedEventArgs() { }
    }

    public delegate void NewPageStartedEventHandler(C1PrintDocument sender, NewPageStartedEventArgs e);

    public enum DocumentPageLayerEnum { Background = 0, Foreground = 1, MainLayer = 2, NearestBelow = 3, OverContent = 4, OverlayLayer = 5 }
}

namespace C1.C1PrintDocument.Util
{
    [Serializable]
    public class OutlineEntry
    {
        internal OutlineEntry(int level, string text, int page, RectangleF area) { Level = level; Text = text; Page = page; PageArea = area; }
        public string Text { get; private set; }
        public int Level { get; private set; }
        /// <summary>The page index, counting from 0.</summary>
        public int Page { get; private set; }
        /// <summary>The entry's area in the document's default unit, from the top left of the page's printable area.</summary>
        public RectangleF PageArea { get; private set; }
    }
}

namespace C1.C1PrintDocument.ControlPrinters
{
    /// <summary>How RenderBlockC1Printable prints a grid.</summary>
    public class DataGridPrintInfo
    {
        public enum PageBreaksEnum { None, SplitRow, KeepRow }
        public enum RowHeightEnum { FixedHeight, VariableHeight, RestrictedHeight }
        public PageBreaksEnum PageBreak { get; set; } = PageBreaksEnum.KeepRow;
        public RowHeightEnum VarRowHeight { get; set; } = RowHeightEnum.VariableHeight;
        public int MaxRowHeight { get; set; }
        public bool RepeatColumnHeaders { get; set; } = true;
    }
}
