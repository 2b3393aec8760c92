// Stand-in for the outside grid library C1.Win.C1FlexGrid, which cannot be had here.
// The grid control: cells, merging, subtotals, sorting, the outline, a DataTable copy, painting,
// hit tests, editing, column dragging and printing. Only the members that 007_DemoPrintFlexGrid
// calls, written from those callers.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public class C1FlexGrid : ScrollableControl, ISupportInitialize, C1.C1PrintDocument.IPrintableGrid
    {
        const int DefaultColWidth = 64, Indent = 14;
        readonly RowCollection rows;
        readonly ColumnCollection cols;
        bool redraw = true;
        int col = -1, dragCol = -1, editRow, editCol;
        TextBox editor;
        string columnInfo;
        object dataSource;
        // State of the print job under way.
        PrintGridFlags printFlags;
        string printHeader, printFooter;
        int printPage, printPageCount, printBottom;

        public C1FlexGrid()
        {
            rows = new RowCollection(this);
            cols = new ColumnCollection(this);
            Styles = new CellStyleCollection();
            Tree = new GridTree(this);
            PrintParameters = new GridPrinter();
            PrintParameters.PrintDocument.PrintPage += PrintPage;
            MouseRow = MouseCol = Row = -1;
            AutoScroll = true;
            DoubleBuffered = true;
            ResizeRedraw = true;
        }

        public event RowColEventHandler CellChanged;
        public event RowColEventHandler BeforeEdit;
        public event DragRowColEventHandler AfterDragColumn;

        public RowCollection Rows { get { return rows; } }
        public ColumnCollection Cols { get { return cols; } }
        public CellStyleCollection Styles { get; private set; }
        public GridTree Tree { get; private set; }
        public GridPrinter PrintParameters { get; private set; }
        public AllowMergingEnum AllowMerging { get; set; }
        public AllowDraggingEnum AllowDragging { get; set; }
        public bool ExtendLastCol { get; set; }
        /// <summary>The row and column under the mouse, or -1.</summary>
        public int MouseRow { get; private set; }
        public int MouseCol { get; private set; }
        /// <summary>The current row, chosen with the mouse; -1 before any.</summary>
        public int Row { get; private set; }

        /// <summary>A designer string; its first number is the column count.</summary>
        public string ColumnInfo
        {
            get { return columnInfo; }
            set
            {
                columnInfo = value;
                int n;
                // Only the leading count is read, so widths, captions and the other column
                // settings in the string are ignored here, unlike C1FlexGrid, which restores its
                // columns from ColumnInfo.
                if (value != null && int.TryParse(value.Split(',')[0], out n)) Cols.Count = n;
            }
        }
        /// <summary>A designer string, kept as it is.</summary>
        public string StyleInfo { get; set; }

        /// <summary>Painting is held off while False.</summary>
        public bool Redraw
        {
            get { return redraw; }
            set { redraw = value; if (value) Invalidate(); }
        }

        /// <summary>A DataTable or DataView whose columns and rows are copied into the scrollable cells, with the column names in row 0.</summary>
        public object DataSource
        {
            get { return dataSource; }
            set
            {
                // The source's columns and rows are copied into the cells once. Later changes to
                // the table or view never reach the grid, and cell edits never reach the table,
                // unlike C1FlexGrid, which binds to its data source and follows it.
                dataSource = value;
                DataView view = value as DataView ?? (value is DataTable ? ((DataTable)value).DefaultView : null);
                if (view == null) return;
                DataColumnCollection columns = view.Table.Columns;
                Rows.Count = Rows.Fixed;
                Rows.Count = Rows.Fixed + view.Count;
                Cols.Count = Cols.Fixed + columns.Count;
                for (int c = 0; c < columns.Count; c++)
                {
                    Column column = Cols[Cols.Fixed + c];
                    column.Name = columns[c].ColumnName;
                    column.DataType = columns[c].DataType;
                    if (Rows.Fixed > 0) this[0, Cols.Fixed + c] = columns[c].ColumnName;
                    for (int r = 0; r < view.Count; r++) this[Rows.Fixed + r, Cols.Fixed + c] = view[r][c];
                }
            }
        }

        /// <summary>A cell's value. In scrollable rows a value is converted to its column's DataType where it can be.</summary>
        public object this[int row, int col]
        {
            get { object v; return rows.List[row].Data.TryGetValue(cols.List[col], out v) ? v : null; }
            set
            {
                Column column = cols.List[col];
                if (row >= Rows.Fixed && column.DataType != null && value != null && !(value is DBNull) && !column.DataType.IsInstanceOfType(value))
                {
                    try { value = Convert.ChangeType(value, column.DataType, CultureInfo.CurrentCulture); }
                    catch (FormatException) { }
                    catch (InvalidCastException) { }
                    catch (OverflowException) { }
                }
                rows.List[row].Data[column] = value;
                Invalidate();
                if (CellChanged != null) CellChanged(this, new RowColEventArgs(row, col));
            }
        }

        public void SetCellStyle(int row, int col, CellStyle style)
        {
            if (style == null) rows.List[row].Styles.Remove(cols.List[col]);
            else rows.List[row].Styles[cols.List[col]] = style;
            Invalidate();
        }

        public void AutoSizeCols()
        {
            for (int c = 0; c < Cols.Count; c++) AutoSizeCol(c);
        }

        /// <summary>Makes the column as wide as its widest text.</summary>
        public void AutoSizeCol(int col)
        {
            int width = 8;
            List<int> depths = new List<int>();
            List<int> visible = VisibleRows(depths);
            for (int i = 0; i < visible.Count; i++)
            {
                int w = TextRenderer.MeasureText(GetText(visible[i], col), CellFont(visible[i], col)).Width + 6;
                if (col == Tree.Column && Tree.Style != TreeStyleFlags.None) w += (depths[i] + 1) * Indent;
                width = Math.Max(width, w);
            }
            Cols[col].Width = width;
            Invalidate();
        }

        public void Subtotal(AggregateEnum aggregate)
        {
            Subtotal(aggregate, 0, -1, -1, null);
        }

        /// <summary>
        /// Clear removes the subtotal rows. Sum inserts a node row of the given level above each run of
        /// adjacent data rows with equal values in groupOn (all rows when groupOn is -1), holding the
        /// caption with {0} = the group's value and the sum of the run's totalOn cells.
        /// </summary>
        public void Subtotal(AggregateEnum aggregate, int level, int groupOn, int totalOn, string caption)
        {
            List<Row> list = rows.List;
            if (aggregate == AggregateEnum.Clear)
            {
                list.RemoveAll(r => r.IsSubtotal);
                Invalidate();
                return;
            }
            int i = Rows.Fixed;
            while (i < list.Count)
            {
                if (list[i].IsNode && list[i].Node.Level <= level) { i++; continue; }
                int start = i;
                bool keyed = false;
                object key = null;
                // In this stub every aggregate other than Clear is computed as a sum, whereas
                // C1FlexGrid computes the one asked for, such as Count, Average, Max or Min.
                decimal sum = 0;
                for (; i < list.Count; i++)
                {
                    if (list[i].IsNode)
                    {
                        if (list[i].Node.Level <= level) break;
                        continue;
                    }
                    object v = groupOn >= 0 ? this[i, groupOn] : null;
                    if (!keyed) { key = v; keyed = true; }
                    else if (!Equals(v, key)) break;
                    object t = this[i, totalOn];
                    if (t != null && !(t is DBNull) && !(t is string)) sum += Convert.ToDecimal(t, CultureInfo.CurrentCulture);
                }
                if (!keyed) continue;
                var node = new Row(this) { IsNode = true, IsSubtotal = true, RowStyle = Styles[(CellStyleEnum)level] };
                node.Node.Level = level;
                list.Insert(start, node);
                i++;
                this[start, groupOn >= 0 ? groupOn : Cols.Fixed] = string.Format(caption ?? "", key);
                this[start, totalOn] = sum;
            }
            Invalidate();
        }

        /// <summary>Sorts the scrollable rows up by the columns col1 to col2, keeping the order of equal rows.</summary>
        public void Sort(SortFlags flags, int col1, int col2)
        {
            List<Row> list = rows.List;
            List<Column> keys = cols.List.GetRange(col1, col2 - col1 + 1);
            Comparison<Row> compare = (a, b) =>
            {
                foreach (Column k in keys)
                {
                    int c = CompareValues(a.Data.ContainsKey(k) ? a.Data[k] : null, b.Data.ContainsKey(k) ? b.Data[k] : null);
                    if (c != 0) return c;
                }
                return 0;
            };
            // SortFlags is ignored here, so rows always go in ascending order, unlike C1FlexGrid,
            // which honours flags such as SortFlags.Descending.
            List<Row> sorted = list.Skip(Rows.Fixed).OrderBy(r => r, Comparer<Row>.Create(compare)).ToList();
            list.RemoveRange(Rows.Fixed, sorted.Count);
            list.AddRange(sorted);
            Invalidate();
        }

        static int CompareValues(object a, object b)
        {
            if (a == null || a is DBNull) return b == null || b is DBNull ? 0 : -1;
            if (b == null || b is DBNull) return 1;
            if (a.GetType() == b.GetType() && a is IComparable) return ((IComparable)a).CompareTo(b);
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
        }

        public void BeginInit() { }
        public void EndInit() { }

        // ----- layout -----

        /// <summary>The rows not hidden by a collapsed node, with each one's outline depth.</summary>
        List<int> VisibleRows(List<int> depths)
        {
            var visible = new List<int>();
            var open = new List<Node>();
            for (int r = 0; r < rows.List.Count; r++)
            {
                Row row = rows.List[r];
                if (r < Rows.Fixed) { visible.Add(r); depths.Add(0); continue; }
                if (row.IsNode)
                    while (open.Count > 0 && open[open.Count - 1].Level >= row.Node.Level) open.RemoveAt(open.Count - 1);
                if (!open.Exists(n => n.Collapsed)) { visible.Add(r); depths.Add(open.Count); }
                if (row.IsNode) open.Add(row.Node);
            }
            return visible;
        }

        /// <summary>Column widths; with ExtendLastCol the last column fills up to the given width (on screen the client width left of the scroll bar).</summary>
        int[] ColumnWidths(int fill)
        {
            int[] widths = cols.List.Select(c => c.Width >= 0 ? c.Width : DefaultColWidth).ToArray();
            if (ExtendLastCol && widths.Length > 0)
                widths[widths.Length - 1] = Math.Max(widths[widths.Length - 1], fill - widths.Sum() + widths[widths.Length - 1]);
            return widths;
        }

        string GetText(int row, int col)
        {
            object v = this[row, col];
            if (v == null) return "";
            string format = cols.List[col].Format;
            if (row >= Rows.Fixed && !string.IsNullOrEmpty(format) && v is IFormattable)
                return ((IFormattable)v).ToString(format, CultureInfo.CurrentCulture);
            return v.ToString();
        }

        CellStyle GetStyle(int row, int col)
        {
            if (row < Rows.Fixed || col < Cols.Fixed) return Styles.Fixed;
            Row r = rows.List[row];
            CellStyle s;
            if (r.Styles.TryGetValue(cols.List[col], out s)) return s;
            return r.RowStyle ?? Styles.Normal;
        }

        Font CellFont(int row, int col)
        {
            return GetStyle(row, col).Font ?? Styles.Normal.Font ?? Font;
        }

        /// <summary>Draws the given rows from (0, 0): merged runs as one cell, the outline in the tree column.</summary>
        void DrawCells(Graphics g, List<int> visible, List<int> depths, int[] widths, bool current)
        {
            int h = Rows.DefaultSize, n = visible.Count, nc = widths.Length;
            // joins[i, c]: the cell of visible row i merges with the one above it.
            var joins = new bool[n, nc];
            // Every mode other than None merges in the same way in this stub: only down a column,
            // and only where the cell to the left merged too. In C1FlexGrid each AllowMergingEnum
            // mode follows its own rule.
            if (AllowMerging != AllowMergingEnum.None)
                for (int i = 1; i < n; i++)
                    for (int c = Cols.Fixed; c < nc; c++)
                        joins[i, c] = visible[i - 1] >= Rows.Fixed && cols.List[c].AllowMerging
                            && GetText(visible[i], c) == GetText(visible[i - 1], c)
                            && (c == Cols.Fixed || joins[i, c - 1]);
            CellStyle normal = Styles.Normal;
            using (var linePen = new Pen(Color.Silver))
            {
                int x = 0;
                for (int c = 0; c < nc; x += widths[c], c++)
                {
                    for (int i = 0; i < n; i++)
                    {
                        if (joins[i, c]) continue;
                        int span = 1;
                        while (i + span < n && joins[i + span, c]) span++;
                        int r = visible[i];
                        var rect = new Rectangle(x, i * h, widths[c], span * h);
                        CellStyle s = GetStyle(r, c);
                        bool selected = current && r == Row && c == col && r >= Rows.Fixed;
                        Color back = selected ? SystemColors.Highlight : s.BackColor.IsEmpty ? normal.BackColor : s.BackColor;
                        Color fore = selected ? SystemColors.HighlightText : s.ForeColor.IsEmpty ? normal.ForeColor : s.ForeColor;
                        using (var brush = new SolidBrush(back)) g.FillRectangle(brush, rect);
                        if (normal.Border.Style != BorderStyleEnum.None || s == Styles.Fixed)
                            g.DrawRectangle(linePen, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
                        Rectangle text = rect;
                        if (c == Tree.Column && Tree.Style != TreeStyleFlags.None && r >= Rows.Fixed)
                        {
                            int left = rect.X + depths[i] * Indent;
                            if (rows.List[r].IsNode)
                            {
                                var box = new Rectangle(left + 2, rect.Y + (h - 9) / 2, 8, 8);
                                using (var pen = new Pen(fore))
                                {
                                    g.DrawRectangle(pen, box);
                                    g.DrawLine(pen, box.X + 2, box.Y + 4, box.X + 6, box.Y + 4);
                                    if (rows.List[r].Node.Collapsed) g.DrawLine(pen, box.X + 4, box.Y + 2, box.X + 4, box.Y + 6);
                                }
                            }
                            text = Rectangle.FromLTRB(left + Indent, rect.Y, rect.Right, rect.Bottom);
                        }
                        object value = this[r, c];
                        bool right = normal.TextAlign == TextAlignEnum.General && r >= Rows.Fixed && value != null && !(value is string)
                            && Type.GetTypeCode(value.GetType()) >= TypeCode.SByte && Type.GetTypeCode(value.GetType()) <= TypeCode.Decimal;
                        text.Inflate(-2, 0);
                        using (var format = new StringFormat { Alignment = right ? StringAlignment.Far : StringAlignment.Near, LineAlignment = StringAlignment.Center,
                            Trimming = StringTrimming.EllipsisCharacter, FormatFlags = StringFormatFlags.LineLimit | (normal.WordWrap ? 0 : StringFormatFlags.NoWrap) })
                        using (var brush = new SolidBrush(fore))
                            g.DrawString(GetText(r, c), CellFont(r, c), brush, text, format);
                    }
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!redraw) return;
            var depths = new List<int>();
            List<int> visible = VisibleRows(depths);
            var size = new Size(ColumnWidths(0).Sum(), visible.Count * Rows.DefaultSize);
            if (AutoScrollMinSize != size) AutoScrollMinSize = size;
            int[] widths = ColumnWidths(DisplayRectangle.Width);
            e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
            DrawCells(e.Graphics, visible, depths, widths, true);
        }

        /// <summary>The row and column drawn at a client point, or -1.</summary>
        void HitTest(Point p, out int row, out int column, out Rectangle cell)
        {
            row = column = -1;
            cell = Rectangle.Empty;
            var depths = new List<int>();
            List<int> visible = VisibleRows(depths);
            int[] widths = ColumnWidths(DisplayRectangle.Width);
            int x = p.X - AutoScrollPosition.X, y = p.Y - AutoScrollPosition.Y, i = y / Rows.DefaultSize;
            if (y < 0 || i >= visible.Count) return;
            for (int c = 0, left = 0; c < widths.Length; left += widths[c], c++)
                if (x >= left && x < left + widths[c])
                {
                    row = visible[i];
                    column = c;
                    cell = new Rectangle(left + AutoScrollPosition.X, i * Rows.DefaultSize + AutoScrollPosition.Y, widths[c], Rows.DefaultSize);
                    if (c == Tree.Column && rows.List[row].IsNode && x < left + (depths[i] + 1) * Indent && x >= left + depths[i] * Indent)
                        cell = Rectangle.Empty; // on the outline's +/- box
                    return;
                }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            int r, c;
            Rectangle cell;
            HitTest(e.Location, out r, out c, out cell);
            MouseRow = r;
            MouseCol = c;
            base.OnMouseMove(e);
        }

        /// <summary>The pointer leaves the grid, or enters its editor, which keeps it on the edited cell.</summary>
        protected override void OnMouseLeave(EventArgs e)
        {
            bool onEditor = editor != null && editor.Bounds.Contains(PointToClient(MousePosition));
            MouseRow = onEditor ? editRow : -1;
            MouseCol = onEditor ? editCol : -1;
            base.OnMouseLeave(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            EndEdit(true);
            Focus();
            int r, c;
            Rectangle cell;
            HitTest(e.Location, out r, out c, out cell);
            MouseRow = r;
            MouseCol = c;
            if (r >= Rows.Fixed)
            {
                Row = r;
                col = c;
                if (cell.IsEmpty) rows.List[r].Node.Collapsed = !rows.List[r].Node.Collapsed;
                Invalidate();
            }
            else if (r >= 0 && c >= Cols.Fixed && AllowDragging == AllowDraggingEnum.Columns && cols.List[c].AllowDragging)
                dragCol = c;
            base.OnMouseDown(e);
        }

        /// <summary>Dropping a dragged header on another movable column moves the column there.</summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            int from = dragCol;
            dragCol = -1;
            int r, c;
            Rectangle cell;
            HitTest(e.Location, out r, out c, out cell);
            base.OnMouseUp(e);
            if (from < 0 || c < Cols.Fixed || c == from || !cols.List[c].AllowDragging) return;
            Column moved = cols.List[from];
            cols.List.RemoveAt(from);
            cols.List.Insert(c, moved);
            Invalidate();
            if (AfterDragColumn != null) AfterDragColumn(this, new DragRowColEventArgs());
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            StartEdit();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.F2) StartEdit();
        }

        /// <summary>Opens an editor on the current cell unless it is fixed, not editable, or BeforeEdit cancels.</summary>
        void StartEdit()
        {
            if (Row < Rows.Fixed || col < Cols.Fixed || Row >= Rows.Count || col >= Cols.Count || !cols.List[col].AllowEditing) return;
            var args = new RowColEventArgs(Row, col);
            if (BeforeEdit != null) BeforeEdit(this, args);
            if (args.Cancel) return;
            var depths = new List<int>();
            int i = VisibleRows(depths).IndexOf(Row);
            int[] widths = ColumnWidths(DisplayRectangle.Width);
            editRow = Row;
            editCol = col;
            object value = this[Row, col];
            // Every editable cell gets a plain TextBox here, whatever its DataType, unlike
            // C1FlexGrid, which for example shows a check box for Boolean columns.
            editor = new TextBox
            {
                Text = value == null ? "" : value.ToString(),
                Bounds = new Rectangle(widths.Take(col).Sum() + AutoScrollPosition.X, i * Rows.DefaultSize + AutoScrollPosition.Y, widths[col], Rows.DefaultSize)
            };
            editor.KeyDown += (s, k) =>
            {
                if (k.KeyCode == Keys.Enter || k.KeyCode == Keys.Escape) { k.Handled = true; EndEdit(k.KeyCode == Keys.Enter); }
            };
            editor.LostFocus += (s, a) => EndEdit(true);
            editor.MouseLeave += (s, a) => MouseRow = MouseCol = -1;
            Controls.Add(editor);
            editor.Focus();
        }

        /// <summary>Closes the editor, storing its text when commit is True.</summary>
        void EndEdit(bool commit)
        {
            TextBox ed = editor;
            if (ed == null) return;
            editor = null;
            if (commit) this[editRow, editCol] = ed.Text;
            Controls.Remove(ed);
            ed.Dispose();
            Focus();
        }

        // ----- printing -----

        /// <summary>
        /// Prints the visible rows through PrintParameters.PrintDocument, the fixed rows on each page.
        /// The header and footer are split at tabs into left, centre and right parts; {0} is the page
        /// number and {1} the page count. Returns False when the print dialog is cancelled.
        /// </summary>
        public bool PrintGrid(string docName, PrintGridFlags flags, string header, string footer)
        {
            PrintDocument pd = PrintParameters.PrintDocument;
            pd.DocumentName = docName;
            if ((flags & PrintGridFlags.ShowPrintDialog) != 0)
                using (var dialog = new PrintDialog { Document = pd })
                    if (dialog.ShowDialog() != DialogResult.OK) return false;
            printFlags = flags;
            printHeader = header;
            printFooter = footer;
            printPage = 0;
            pd.Print();
            return true;
        }

        void PrintPage(object sender, PrintPageEventArgs e)
        {
            Graphics g = e.Graphics;
            // Page bounds come in hundredths of an inch; drawing in points keeps text and lines together when Mono prints.
            g.PageUnit = GraphicsUnit.Point;
            g.ScaleTransform(0.72f, 0.72f);
            Rectangle bounds = e.MarginBounds;
            Font headerFont = PrintParameters.HeaderFont ?? Font, footerFont = PrintParameters.FooterFont ?? Font;
            int headerHeight = string.IsNullOrEmpty(printHeader) ? 0 : (int)headerFont.GetHeight(g) + 10;
            int footerHeight = string.IsNullOrEmpty(printFooter) ? 0 : (int)footerFont.GetHeight(g) + 10;
            var depths = new List<int>();
            List<int> visible = VisibleRows(depths);
            int[] widths = ColumnWidths(0);
            float scale = 1;
            if ((printFlags & PrintGridFlags.FitToPage) != 0 && widths.Sum() > bounds.Width) scale = (float)bounds.Width / widths.Sum();
            int fixedRows = Math.Min(Rows.Fixed, visible.Count);
            int perPage = Math.Max(1, (int)((bounds.Height - headerHeight - footerHeight) / scale / Rows.DefaultSize) - fixedRows);
            int bodyRows = visible.Count - fixedRows;
            if (printPage == 0) printPageCount = Math.Max(1, (bodyRows + perPage - 1) / perPage);
            int first = fixedRows + printPage * perPage, count = Math.Min(perPage, visible.Count - first);
            printPage++;

            var pageRows = visible.Take(fixedRows).Concat(visible.Skip(first).Take(count)).ToList();
            var pageDepths = depths.Take(fixedRows).Concat(depths.Skip(first).Take(count)).ToList();
            var state = g.Save();
            g.TranslateTransform(bounds.Left, bounds.Top + headerHeight);
            g.ScaleTransform(scale, scale);
            DrawCells(g, pageRows, pageDepths, widths, false);
            g.Restore(state);
            printBottom = bounds.Top + headerHeight + (int)Math.Ceiling(pageRows.Count * Rows.DefaultSize * scale) + 1;
            DrawParts(g, printHeader, headerFont, new Rectangle(bounds.Left, bounds.Top, bounds.Width, headerHeight));
            DrawParts(g, printFooter, footerFont, new Rectangle(bounds.Left, bounds.Bottom - footerHeight, bounds.Width, footerHeight));
            e.HasMorePages = printPage < printPageCount;
        }

        /// <summary>Draws the grid into a document as PrintGrid prints it fit to the width, in pages of the
        /// given height (points), each one an image on a document page of its own.</summary>
        C1.C1PrintDocument.MeasureInfo C1.C1PrintDocument.IPrintableGrid.Render(C1.C1PrintDocument.C1PrintDocument doc, float width, float height)
        {
            const int dpi = 200;
            printFlags = PrintGridFlags.FitToPage;
            printHeader = printFooter = null;
            printPage = 0;
            var bounds = new Rectangle(0, 0, (int)(width * 100 / 72), (int)(height * 100 / 72));
            C1.C1PrintDocument.MeasureInfo info;
            bool more;
            do
            {
                if (printPage > 0) doc.NewPage();
                var page = new Bitmap(bounds.Width * dpi / 100, bounds.Height * dpi / 100);
                // At 72 dpi, as on Mono's print surface, text keeps its size in points beside the lines.
                page.SetResolution(72, 72);
                using (Graphics g = Graphics.FromImage(page))
                {
                    g.ScaleTransform(dpi / 72f, dpi / 72f);
                    var e = new PrintPageEventArgs(g, bounds, bounds, null);
                    PrintPage(this, e);
                    more = e.HasMorePages;
                }
                Bitmap drawn = page.Clone(new Rectangle(0, 0, page.Width, Math.Min(page.Height, printBottom * dpi / 100)), page.PixelFormat);
                drawn.SetResolution(dpi, dpi);
                page.Dispose();
                info = doc.RenderBlock(new C1.C1PrintDocument.RenderImage(doc) { Image = drawn });
            } while (more);
            return info;
        }

        void DrawParts(Graphics g, string text, Font font, Rectangle rect)
        {
            if (string.IsNullOrEmpty(text)) return;
            string[] parts = text.Split('\t');
            var aligns = new[] { StringAlignment.Near, StringAlignment.Center, StringAlignment.Far };
            for (int i = 0; i < parts.Length && i < 3; i++)
                using (var format = new StringFormat { Alignment = aligns[i], LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoClip })
                    g.DrawString(string.Format(parts[i], printPage, printPageCount), font, Brushes.Black, rect, format);
        }
    }
}
