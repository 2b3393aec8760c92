// Stand-in for the C1.C1PrintDocument library (not available here): tables laid out as rows and
// columns of cells, with spans, borders and back colours, split between pages at row boundaries.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace C1.C1PrintDocument
{
    internal class TableLayout
    {
        class Row { public TableBand Band; public TableRow Element; public float Height; }

        readonly C1PrintDocument _doc;
        readonly RenderTable _table;
        readonly List<Row> _rows = new List<Row>();
        readonly float[] _colW;
        readonly bool[,] _covered;
        readonly int _headerRows;
        readonly List<TableCellRenderedEventArgs> _placed = new List<TableCellRenderedEventArgs>();
        public float Width { get { return _colW.Sum(); } }
        public float TotalHeight { get { return _rows.Sum(r => r.Height); } }

        public TableLayout(C1PrintDocument doc, RenderTable table, float availW)
        {
            _doc = doc;
            _table = table;
            foreach (TableBand band in table.Bands)
                foreach (TableRow row in band.Rows)
                    _rows.Add(new Row { Band = band, Element = row });
            _headerRows = table.Header.Rows.Count;
            int n = Math.Max(table.Columns.Count, _rows.Count == 0 ? 0 : _rows.Max(r => r.Element.Cells.Count));
            while (table.Columns.Count < n) table.Columns.Add();
            _colW = new float[n];
            _covered = new bool[_rows.Count, n];
            for (int i = 0; i < _rows.Count; i++)
                for (int c = 0; c < n; c++)
                {
                    TableCell cell = CellAt(i, c);
                    if (cell == null || _covered[i, c]) continue;
                    for (int r = i; r < Math.Min(_rows.Count, i + Math.Max(1, cell.SpanRows)); r++)
                        for (int k = c; k < Math.Min(n, c + Math.Max(1, cell.SpanColumns)); k++)
                            if (r != i || k != c) _covered[r, k] = true;
                }
            ColumnWidths(availW);
            RowHeights();
        }

        TableCell CellAt(int row, int col) { Row r = _rows[row]; return col < r.Element.Cells.Count ? r.Element.Cells[col] : null; }
        int SpanCols(TableCell cell, int c) { return Math.Min(_colW.Length - c, Math.Max(1, cell.SpanColumns)); }
        int SpanRows(TableCell cell, int i) { return Math.Min(_rows.Count - i, Math.Max(1, cell.SpanRows)); }

        C1DocStyle[] Chain(int i, int c)
        {
            Row row = _rows[i];
            TableColumn col = _table.Columns[c];
            TableCell cell = CellAt(i, c);
            return new[]
            {
                cell == null || cell.RenderObject == null ? null : cell.RenderObject.StyleIfMade,
                cell == null ? null : cell.StyleIfMade, cell == null ? null : cell.StyleTableCellIfMade,
                row.Element.StyleTableCellIfMade, row.Element.StyleIfMade, col.StyleTableCellIfMade, col.StyleIfMade,
                row.Band.StyleTableCellIfMade, row.Band.StyleIfMade, _table.StyleTableCellIfMade, _table.StyleIfMade, _doc.StyleTableCell
            };
        }

        RectangleF Padding(int i, int c)
        {
            TableCell cell = CellAt(i, c);
            foreach (C1DocStyle s in new[] { cell == null ? null : cell.StyleIfMade, _rows[i].Element.StyleIfMade })
                if (s != null && (s.Padding.LeftPt + s.Padding.RightPt + s.Padding.TopPt + s.Padding.BottomPt) > 0)
                    return RectangleF.FromLTRB(s.Padding.LeftPt, s.Padding.TopPt, s.Padding.RightPt, s.Padding.BottomPt);
            return RectangleF.FromLTRB(2, 1, 2, 1);
        }

        SizeF Content(int i, int c, float width)
        {
            TableCell cell = CellAt(i, c);
            RectangleF pad = Padding(i, c);
            SizeF s;
            RenderImage image = cell == null ? null : cell.RenderObject as RenderImage;
            if (image != null && image.Image != null)
            {
                float dpi = image.Image.HorizontalResolution > 0 ? image.Image.HorizontalResolution : 96;
                s = new SizeF(image.Image.Width * 72f / dpi, image.Image.Height * 72f / dpi);
                if (!float.IsNaN(width) && s.Width > width - pad.Left - pad.Width) s = new SizeF(width, s.Height * (width - pad.Left - pad.Width) / s.Width);
            }
            else
            {
                string text = cell == null || !(cell.RenderObject is RenderText) ? "" : ((RenderText)cell.RenderObject).Text;
                s = TextLook.Of(_doc, Chain(i, c)).Measure(text, float.IsNaN(width) ? width : Math.Max(1, width - pad.Left - pad.Width));
            }
            return new SizeF(s.Width + pad.Left + pad.Width, s.Height + pad.Top + pad.Height);
        }

        void ColumnWidths(float availW)
        {
            int n = _colW.Length;
            if (n == 0) return;
            float tableW = _table.FixedWidth(availW);
            float basis = tableW > 0 ? tableW : availW;
            float[] fixedW = _table.Columns.Items.Select(col => col.FixedWidth(basis)).ToArray();
            List<int> auto = Enumerable.Range(0, n).Where(c => fixedW[c] <= 0).ToList();
            float rest = basis - fixedW.Sum();
            for (int c = 0; c < n; c++)
            {
                if (fixedW[c] > 0) { _colW[c] = fixedW[c]; continue; }
                float w = 8;
                for (int i = 0; i < _rows.Count; i++)
                {
                    TableCell cell = CellAt(i, c);
                    if (cell != null && !_covered[i, c] && cell.SpanColumns <= 1) w = Math.Max(w, Content(i, c, float.NaN).Width);
                }
                _colW[c] = w;
            }
            // automatic columns share what the set widths leave: narrow ones keep their width and
            // the wider ones share the rest when it is short; all of it goes, in proportion to their
            // contents, when the table's width is set
            float autoSum = auto.Sum(c => _colW[c]);
            rest = Math.Max(rest, 4 * auto.Count);
            if (autoSum > rest)
            {
                int left = auto.Count;
                foreach (int c in auto.OrderBy(c => _colW[c]).ToList())
                {
                    float share = rest / left--;
                    if (_colW[c] > share) _colW[c] = share;
                    rest -= _colW[c];
                }
            }
            else if (autoSum > 0 && (tableW > 0 || !_table.AutoWidth))
                foreach (int c in auto) _colW[c] = _colW[c] * rest / autoSum;
        }

        void RowHeights()
        {
            float max = _table.MaxRowHeightPt;
            for (int i = 0; i < _rows.Count; i++)
            {
                Row row = _rows[i];
                float h = row.Element.FixedHeight(0);
                if (row.Element.Cells.Count == 0)
                    h = Math.Max(h, TextLook.Of(_doc, row.Element.StyleTableCellIfMade, row.Band.StyleTableCellIfMade, _table.StyleTableCellIfMade, _table.StyleIfMade).Measure("", float.NaN).Height + 2);
                for (int c = 0; c < _colW.Length; c++)
                {
                    TableCell cell = CellAt(i, c);
                    if (_covered[i, c]) continue;
                    h = Math.Max(h, _table.Columns[c].FixedHeight(0));
                    if (cell == null) { h = Math.Max(h, Content(i, c, _colW[c]).Height); continue; }
                    h = Math.Max(h, cell.FixedHeight(0));
                    if (SpanRows(cell, i) == 1) h = Math.Max(h, Content(i, c, SpannedWidth(c, SpanCols(cell, c))).Height);
                }
                row.Height = max > 0 ? Math.Min(h, max) : h;
            }
            for (int i = 0; i < _rows.Count; i++)
                for (int c = 0; c < _colW.Length; c++)
                {
                    TableCell cell = CellAt(i, c);
                    if (cell == null || _covered[i, c] || SpanRows(cell, i) == 1) continue;
                    int last = i + SpanRows(cell, i) - 1;
                    float need = Content(i, c, SpannedWidth(c, SpanCols(cell, c))).Height - Enumerable.Range(i, last - i + 1).Sum(r => _rows[r].Height);
                    if (need > 0) _rows[last].Height += need;
                }
        }

        float SpannedWidth(int c, int span) { return _colW.Skip(c).Take(span).Sum(); }

        /// <summary>A row, or the part of a row that may split, placed on one page.</summary>
        class Piece { public int Row; public float Height; public string[] Texts; }

        Piece Whole(int row) { return new Piece { Row = row, Height = _rows[row].Height }; }

        /// <summary>Places the rows from the top of the body, starting new pages as needed (a row that
        /// may split is shared between pages); returns the last part's area.</summary>
        public RectangleF Place(C1PrintDocument doc, float left, float top, float bodyH, Func<float> breakPage, Func<PointF> origin)
        {
            List<Piece> part = new List<Piece>();
            float y = top;
            RectangleF last = RectangleF.Empty;
            bool any = false;
            float firstH = _rows.Take(_headerRows + 1).Sum(r => r.Height);
            if (top > 0 && top + firstH > bodyH && !(_rows.Count > _headerRows && _rows[_headerRows].Element.CanSplit)) y = top = breakPage();
            // a footer band that reprints closes each page, so the body rows leave room for it
            int foot = _rows.Count - _table.Footer.Rows.Count;
            float footH = _table.Footer.Reprint ? _rows.Skip(foot).Sum(r => r.Height) : 0;
            for (int i = 0; i < _rows.Count; i++)
            {
                Piece piece = Whole(i);
                bool fresh = false;
                float room = i < foot ? bodyH - footH : bodyH;
                while (i >= _headerRows && y + piece.Height > room)
                {
                    Piece[] split = Split(piece, room - y);
                    bool bodyOnPage = part.Any(p => p.Row >= _headerRows);
                    // a row that cannot split and does not fit a new page is placed whole
                    if (split == null && (fresh || (!bodyOnPage && top <= 0))) break;
                    if (split != null) { part.Add(split[0]); bodyOnPage = true; piece = split[1]; }
                    if (bodyOnPage && footH > 0 && i < foot) for (int f = foot; f < _rows.Count; f++) part.Add(Whole(f));
                    if (bodyOnPage) { Emit(doc, part, left, top, origin); part.Clear(); }
                    y = top = breakPage();
                    if (bodyOnPage && _table.Header.Reprint)
                        for (int h = 0; h < _headerRows; h++) if (!_rows[h].Element.Once) part.Add(Whole(h));
                    y += part.Sum(p => p.Height);
                    fresh = true;
                }
                part.Add(piece);
                y += piece.Height;
                any = true;
            }
            if (any) last = Emit(doc, part, left, top, origin);
            else { PointF o = origin(); last = new RectangleF(o.X + left, o.Y + top, 0, 0); }
            return last;
        }

        /// <summary>A row that may split cut where room ends: its cells' text up to the last whole
        /// line that fits, and the rest; null when the row may not or cannot be split.</summary>
        Piece[] Split(Piece piece, float room)
        {
            int i = piece.Row, n = _colW.Length;
            if (!_rows[i].Element.CanSplit || room <= 0) return null;
            for (int r = 0; r <= i; r++)
                for (int c = 0; c < n; c++)
                {
                    TableCell spanning = CellAt(r, c);
                    if (spanning != null && !_covered[r, c] && SpanRows(spanning, r) > 1 && r + SpanRows(spanning, r) > i) return null;
                }
            string[] first = new string[n], rest = new string[n];
            float restH = 0;
            bool fitted = false, more = false;
            for (int c = 0; c < n; c++)
            {
                TableCell cell = CellAt(i, c);
                if (_covered[i, c] || cell == null) continue;
                if (cell.RenderObject is RenderImage) return null;
                string text = piece.Texts != null ? piece.Texts[c] : cell.RenderObject is RenderText ? ((RenderText)cell.RenderObject).Text : "";
                text = text ?? "";
                RectangleF pad = Padding(i, c);
                float innerW = Math.Max(1, SpannedWidth(c, SpanCols(cell, c)) - pad.Left - pad.Width);
                TextLook look = TextLook.Of(_doc, Chain(i, c));
                int fit = text.Length == 0 ? 0 : look.Measure(text, innerW).Height + pad.Top + pad.Height <= room ? text.Length : look.Fit(text, innerW, room - pad.Top - pad.Height);
                first[c] = text.Substring(0, fit);
                rest[c] = text.Substring(fit).TrimStart();
                if (fit > 0) fitted = true;
                if (rest[c].Length > 0) { more = true; restH = Math.Max(restH, look.Measure(rest[c], innerW).Height + pad.Top + pad.Height); }
            }
            if (!fitted || !more) return null;
            return new[] { new Piece { Row = i, Height = room, Texts = first }, new Piece { Row = i, Height = restH, Texts = rest } };
        }

        RectangleF Emit(C1PrintDocument doc, List<Piece> rows, float left, float top, Func<PointF> origin)
        {
            PointF o = origin();
            TableItem item = Build(o.X + left, o.Y + top, rows);
            doc.AddItem(item);
            foreach (TableCellRenderedEventArgs e in _placed) _table.OnCellRendered(e);
            return item.Bounds;
        }

        public TableItem Build(float x, float y) { return Build(x, y, Enumerable.Range(0, _rows.Count).Select(Whole).ToList()); }

        TableItem Build(float x0, float y0, List<Piece> rows)
        {
            TableItem item = new TableItem();
            _placed.Clear();
            float[] xs = new float[_colW.Length + 1];
            for (int c = 0; c < _colW.Length; c++) xs[c + 1] = xs[c] + _colW[c];
            float[] ys = new float[rows.Count + 1];
            for (int k = 0; k < rows.Count; k++) ys[k + 1] = ys[k] + rows[k].Height;
            List<PageItem> lines = new List<PageItem>();
            for (int k = 0; k < rows.Count; k++)
            {
                int i = rows[k].Row;
                Row row = _rows[i];
                List<Tuple<string, int, int>> texts = new List<Tuple<string, int, int>>();
                for (int c = 0; c < _colW.Length; c++)
                {
                    if (_covered[i, c]) continue;
                    TableCell cell = CellAt(i, c);
                    int sc = cell == null ? 1 : SpanCols(cell, c), sr = cell == null ? 1 : SpanRows(cell, i);
                    int lastK = k;
                    while (lastK + 1 < rows.Count && lastK - k + 1 < sr && rows[lastK + 1].Row == rows[lastK].Row + 1) lastK++;
                    RectangleF rect = RectangleF.FromLTRB(x0 + xs[c], y0 + ys[k], x0 + xs[c + sc], y0 + ys[lastK + 1]);
                    C1DocStyle[] chain = Chain(i, c);
                    TextLook look = TextLook.Of(_doc, chain);
                    if (look.Back.A > 0) item.Parts.Add(new ShapeItem { Kind = ShapeKind.Rectangle, Bounds = rect, FillColor = look.Back });
                    RectangleF pad = Padding(i, c);
                    RectangleF inner = RectangleF.FromLTRB(rect.Left + pad.Left, rect.Top + pad.Top, rect.Right - pad.Width, rect.Bottom - pad.Height);
                    string text = "";
                    if (cell != null && cell.RenderObject is RenderImage)
                        item.Parts.Add(CellImage((RenderImage)cell.RenderObject, inner, chain));
                    else if (cell != null && cell.RenderObject is RenderText)
                    {
                        text = rows[k].Texts != null ? rows[k].Texts[c] : ((RenderText)cell.RenderObject).Text;
                        look.Back = Color.Transparent;
                        item.Parts.Add(look.Item(text, inner, DocumentPageLayerEnum.MainLayer));
                    }
                    texts.Add(Tuple.Create(text, sc, lastK - k + 1));
                    _placed.Add(new TableCellRenderedEventArgs(row.Band, row.Band.Rows.Items.IndexOf(row.Element), c, text, _doc.ToDefault(rect)));
                    if (cell != null) AddBorders(lines, rect, cell.StyleIfMade, cell.StyleTableCellIfMade, row.Element.StyleTableCellIfMade, _table.Columns[c].StyleTableCellIfMade);
                    // grid lines after this cell and below it
                    if (c + sc < _colW.Length && Visible(_table.StyleTableCell, _table.Columns[c + sc - 1].StyleTableCellIfMade, v: true))
                        lines.Add(ShapeItem.Line(rect.Right, rect.Top, rect.Right, rect.Bottom, _table.StyleTableCell.BorderTableVert));
                    if (lastK + 1 < rows.Count && Visible(_table.StyleTableCell, _rows[rows[lastK].Row].Element.StyleTableCellIfMade, v: false))
                        lines.Add(ShapeItem.Line(rect.Left, rect.Bottom, rect.Right, rect.Bottom, _table.StyleTableCell.BorderTableHorz));
                }
                item.Rows.Add(texts);
                RectangleF rowRect = RectangleF.FromLTRB(x0, y0 + ys[k], x0 + xs[_colW.Length], y0 + ys[k + 1]);
                C1DocStyle rs = row.Element.StyleIfMade;
                if (rs != null) AddBorders(lines, rowRect, rs);
                C1DocStyle bs = row.Band.StyleIfMade;
                if (bs != null && bs.Borders.Top.Visible && (k == 0 || _rows[rows[k - 1].Row].Band != row.Band))
                    lines.Add(ShapeItem.Line(rowRect.Left, rowRect.Top, rowRect.Right, rowRect.Top, bs.Borders.Top));
                if (bs != null && bs.Borders.Bottom.Visible && (k == rows.Count - 1 || _rows[rows[k + 1].Row].Band != row.Band))
                    lines.Add(ShapeItem.Line(rowRect.Left, rowRect.Bottom, rowRect.Right, rowRect.Bottom, bs.Borders.Bottom));
            }
            item.Bounds = new RectangleF(x0, y0, xs[_colW.Length], ys[rows.Count]);
            AddBorders(lines, item.Bounds, _table.Style);
            item.Parts.AddRange(lines);
            return item;
        }

        /// <summary>Whether the grid line between cells shows: the table's cell style draws it unless
        /// the column's (vertical) or row's (horizontal) cell style turns it off.</summary>
        static bool Visible(C1DocStyle table, C1DocStyle part, bool v)
        {
            foreach (C1DocStyle s in new[] { table, part })
                if (s != null && !(v ? s.BorderTableVert : s.BorderTableHorz).Visible) return false;
            return true;
        }

        static void AddBorders(List<PageItem> lines, RectangleF r, params C1DocStyle[] styles)
        {
            LineDef top = null, bottom = null, left = null, right = null;
            foreach (C1DocStyle s in styles.Where(s => s != null))
            {
                if (top == null && s.Borders.Top.Visible) top = s.Borders.Top;
                if (bottom == null && s.Borders.Bottom.Visible) bottom = s.Borders.Bottom;
                if (left == null && s.Borders.Left.Visible) left = s.Borders.Left;
                if (right == null && s.Borders.Right.Visible) right = s.Borders.Right;
            }
            if (top != null) lines.Add(ShapeItem.Line(r.Left, r.Top, r.Right, r.Top, top));
            if (bottom != null) lines.Add(ShapeItem.Line(r.Left, r.Bottom, r.Right, r.Bottom, bottom));
            if (left != null) lines.Add(ShapeItem.Line(r.Left, r.Top, r.Left, r.Bottom, left));
            if (right != null) lines.Add(ShapeItem.Line(r.Right, r.Top, r.Right, r.Bottom, right));
        }

        static ImageItem CellImage(RenderImage image, RectangleF area, C1DocStyle[] chain)
        {
            C1DocStyle withAlign = chain.FirstOrDefault(s => s != null) ?? image.Style;
            ImageAlignDef a = withAlign.ImageAlign;
            ImageItem item = new ImageItem { Image = image.Image, Bounds = area };
            if (image.Image == null) return item;
            if (a.TileHorz || a.TileVert) { item.Tile = true; return item; }
            float dpi = image.Image.HorizontalResolution > 0 ? image.Image.HorizontalResolution : 96;
            SizeF size = new SizeF(image.Image.Width * 72f / dpi, image.Image.Height * 72f / dpi);
            if (a.StretchHorz) size.Width = area.Width;
            if (a.StretchVert) size.Height = area.Height;
            if (a.BestFit || size.Width > area.Width || size.Height > area.Height)
            {
                float k = Math.Min(area.Width / size.Width, area.Height / size.Height);
                size = a.KeepAspectRatio || !a.BestFit ? new SizeF(size.Width * k, size.Height * k) : area.Size;
            }
            float x = a.AlignHorz == ImageAlignHorzEnum.Center ? (area.Width - size.Width) / 2 : a.AlignHorz == ImageAlignHorzEnum.Right ? area.Width - size.Width : 0;
            float y = a.AlignVert == ImageAlignVertEnum.Middle ? (area.Height - size.Height) / 2 : a.AlignVert == ImageAlignVertEnum.Bottom ? area.Height - size.Height : 0;
            item.Bounds = new RectangleF(area.X + x, area.Y + y, size.Width, size.Height);
            return item;
        }
    }
}
