// Stand-in for the C1.C1PrintDocument library (not available here): the document. Block calls flow
// top to bottom through the body (between page header and footer, in ColumnCount columns) and start
// a new page when it is full; direct calls place items at given coordinates (from the top left of the
// printable area) on the current page and layer. Every new page raises NewPageStarted.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization.Formatters.Binary;
using C1.C1PrintDocument.Util;

[assembly: InternalsVisibleTo("C1.Win.C1PrintPreview")]

namespace C1.C1PrintDocument
{
    public class C1PrintDocument : Component
    {
        C1DocStyle _style, _styleTableCell;
        UnitTypeEnum _defaultUnit = UnitTypeEnum.Twips;
        internal List<PageData> Pages = new List<PageData>();
        internal List<OutlineEntry> Outline = new List<OutlineEntry>();
        int _col;
        float _y;
        Bitmap _graphicsImage;
        Graphics _graphics;
        PointF _graphicsAt;

        public C1PrintDocument()
        {
            _style = new C1DocStyle(this, null, false);
            _styleTableCell = new C1DocStyle(this, null, false);
            PageSettings = new DocumentPageSettings();
            PageHeader = new DocumentElementWithRO(this);
            PageFooter = new DocumentElementWithRO(this);
            ColumnSpacingUnit = new Unit(0.5, UnitTypeEnum.Inch);
            ColumnCount = 1;
            PageLayer = DocumentPageLayerEnum.MainLayer;
            DocumentName = "";
        }

        public event NewPageStartedEventHandler NewPageStarted;
        /// <summary>Raised when the document starts, ends, is cleared or loaded (the preview listens).</summary>
        internal event EventHandler Changed;
        void OnChanged() { if (Changed != null) Changed(this, EventArgs.Empty); }
        /// <summary>Raised when items were drawn on pages already shown (the preview redraws them).</summary>
        internal event EventHandler PagesRedrawn;

        public C1DocStyle Style { get { return _style; } set { _style = value ?? new C1DocStyle(this, null, false); } }
        public C1DocStyle StyleTableCell { get { return _styleTableCell; } }
        public string DocumentName { get; set; }
        public int ColumnCount { get; set; }
        public Unit ColumnSpacingUnit { get; private set; }
        public string ColumnSpacingStr { get { return ColumnSpacingUnit.UnitValue; } set { ColumnSpacingUnit.UnitValue = value; } }
        public UnitTypeEnum DefaultUnit { get { return _defaultUnit; } set { _defaultUnit = value; } }
        public DocumentPageSettings PageSettings { get; set; }
        public DocumentPageLayerEnum PageLayer { get; set; }
        public DocumentElementWithRO PageHeader { get; private set; }
        public DocumentElementWithRO PageFooter { get; private set; }
        public MeasureInfo LastRenderedInfo { get; private set; }
        /// <summary>The current page, counting from 1.</summary>
        public int CurrentPage { get { return Pages.Count; } }
        public int PageCount { get { return Pages.Count; } }
        /// <summary>The current column, counting from 0.</summary>
        public int CurrentColumn { get { return _col; } }
        public SizeF PrintableAreaSize { get { return new SizeF((float)FromPoints(PrintW), (float)FromPoints(PrintH)); } }
        public SizeF BodyAreaSize { get { return new SizeF((float)FromPoints(PrintW), (float)FromPoints(BodyH)); } }

        /// <summary>"color:False;landscape:False;margins:l,r,t,b;papersize:w,h,name" in hundredths of an inch.</summary>
        public string C1DPageSettings
        {
            set
            {
                foreach (string part in (value ?? "").Split(';'))
                {
                    int colon = part.IndexOf(':');
                    if (colon < 0) continue;
                    string key = part.Substring(0, colon).Trim().ToLowerInvariant();
                    string[] v = part.Substring(colon + 1).Split(',');
                    if (key == "color") PageSettings.Color = bool.Parse(v[0]);
                    else if (key == "landscape") PageSettings.Landscape = bool.Parse(v[0]);
                    else if (key == "margins") PageSettings.Margins = new Margins(int.Parse(v[0]), int.Parse(v[1]), int.Parse(v[2]), int.Parse(v[3]));
                    else if (key == "papersize")
                    {
                        int w = int.Parse(v[0]), h = int.Parse(v[1]);
                        PageSettings.PaperSize = PageSettings.PrinterSettings.PaperSizes.Cast<PaperSize>().FirstOrDefault(p => p.Width == w && p.Height == h)
                            ?? new PaperSize("Custom", w, h);
                    }
                }
            }
        }

        // ---- geometry, in points ----
        float PageW { get { return (PageSettings.Landscape ? PageSettings.PaperSize.Height : PageSettings.PaperSize.Width) * 0.72f; } }
        float PageH { get { return (PageSettings.Landscape ? PageSettings.PaperSize.Width : PageSettings.PaperSize.Height) * 0.72f; } }
        float MarginLeft { get { return PageSettings.Margins.Left * 0.72f; } }
        float MarginTop { get { return PageSettings.Margins.Top * 0.72f; } }
        float PrintW { get { return PageW - MarginLeft - PageSettings.Margins.Right * 0.72f; } }
        float PrintH { get { return PageH - MarginTop - PageSettings.Margins.Bottom * 0.72f; } }
        float HeaderH { get { return (float)PageHeader.HeightUnit.ToPoints(PrintH); } }
        float FooterH { get { return (float)PageFooter.HeightUnit.ToPoints(PrintH); } }
        float BodyH { get { return Math.Max(1, PrintH - HeaderH - FooterH); } }
        float ColumnSpacing { get { return ColumnCount > 1 ? (float)ColumnSpacingUnit.ToPoints(PrintW) : 0; } }
        float ColumnW { get { int n = Math.Max(1, ColumnCount); return (PrintW - ColumnSpacing * (n - 1)) / n; } }
        /// <summary>The top left of the current column's body on the page.</summary>
        PointF BodyOrigin { get { return new PointF(MarginLeft + _col * (ColumnW + ColumnSpacing), MarginTop + HeaderH); } }
        PointF PrintOrigin { get { return new PointF(MarginLeft, MarginTop); } }
        PageData Page { get { if (Pages.Count == 0) NewPageInternal(); return Pages[Pages.Count - 1]; } }
        int _directPage;
        PageData DirectTarget { get { return _directPage > 0 ? Pages[_directPage - 1] : Page; } }

        /// <summary>The page (counting from 1) that direct rendering goes to, also in a finished document;
        /// 0 for the current page. Setting it redraws the pages shown.</summary>
        public int DirectPage
        {
            get { return _directPage; }
            set
            {
                if (value < 0 || value > Pages.Count) throw new ArgumentOutOfRangeException("value");
                _directPage = value;
                if (PagesRedrawn != null) PagesRedrawn(this, EventArgs.Empty);
            }
        }

        internal double FromPoints(double points) { return points / Unit.PointsPer(DefaultUnit); }

        /// <summary>A length argument in points: a number in the default unit, a unit string or a Unit; NaN when empty.</summary>
        internal float ToPoints(object value, float basis)
        {
            if (value == null || value is DBNull) return float.NaN;
            Unit u = value as Unit;
            if (u == null)
            {
                string s = value as string;
                if (s != null)
                {
                    if (s.Trim().Length == 0) return float.NaN;
                    u = new Unit(s, DefaultUnit);
                }
                else u = new Unit(Convert.ToDouble(value, CultureInfo.InvariantCulture), DefaultUnit);
            }
            return (float)u.ToPoints(basis);
        }

        static float Given(float value) { return value > 0 ? value : float.NaN; }
        static float Or(float value, float fallback) { return float.IsNaN(value) ? fallback : value; }

        MeasureInfo Info(RectangleF pageRect)
        {
            return LastRenderedInfo = new MeasureInfo(ToDefault(pageRect));
        }

        // ---- document lifecycle ----
        public void StartDoc()
        {
            Pages = new List<PageData>();
            Outline = new List<OutlineEntry>();
            NewPageInternal();
            OnChanged();
        }

        public void EndDoc() { OnChanged(); }

        public void KillDoc()
        {
            Pages = new List<PageData>();
            Outline = new List<OutlineEntry>();
            _col = 0;
            _y = 0;
            OnChanged();
        }

        public void NewPage() { NewPageInternal(); }

        public void NewColumn()
        {
            if (_col + 1 < Math.Max(1, ColumnCount)) { _col++; _y = 0; }
            else NewPageInternal();
        }

        void BreakPage() { NewColumn(); }

        void NewPageInternal()
        {
            PageData page = new PageData { Size = new SizeF(PageW, PageH) };
            Pages.Add(page);
            _col = 0;
            _y = 0;
            PlaceBand(page, PageHeader, new RectangleF(MarginLeft, MarginTop, PrintW, HeaderH));
            PlaceBand(page, PageFooter, new RectangleF(MarginLeft, MarginTop + PrintH - FooterH, PrintW, FooterH));
            if (NewPageStarted != null)
            {
                DocumentPageLayerEnum layer = PageLayer;
                NewPageStarted(this, new NewPageStartedEventArgs());
                PageLayer = layer;
            }
        }

        void PlaceBand(PageData page, DocumentElementWithRO band, RectangleF area)
        {
            if (band.RenderObject == null || area.Height <= 0) return;
            RenderText rt = band.RenderObject as RenderText;
            if (rt != null)
            {
                TextLook look = TextLook.Of(this, rt.StyleIfMade, band.StyleIfMade);
                page.Items.Add(look.Item(rt.Text, area, DocumentPageLayerEnum.MainLayer));
            }
            else PlaceDirect(page, band.RenderObject, area.Location, area.Width, DocumentPageLayerEnum.MainLayer);
        }

        public void AddOutlineEntry(int level, string text)
        {
            PointF o = BodyOrigin;
            Outline.Add(new OutlineEntry(level, text, Pages.Count == 0 ? 0 : Pages.Count - 1, ToDefault(new RectangleF(o.X, o.Y + _y, ColumnW, 12))));
        }

        // ---- block rendering ----
        public MeasureInfo RenderBlockText(string text) { return RenderBlockText(text, null, null, null); }
        public MeasureInfo RenderBlockText(string text, C1DocStyle style) { return RenderBlockText(text, null, null, style); }
        public MeasureInfo RenderBlockText(string text, object width, object height) { return RenderBlockText(text, width, height, null); }
        public MeasureInfo RenderBlockText(string text, object width, object height, C1DocStyle style)
        {
            return FlowText(text, TextLook.Of(this, style ?? Style), ToPoints(width, ColumnW), ToPoints(height, BodyH), true);
        }

        /// <summary>Text that continues the flow; the stand-in starts it as a block of its own.</summary>
        public MeasureInfo RenderInlineText(string text, C1DocStyle style) { return RenderBlockText(text, style); }

        public MeasureInfo MeasureBlockText(string text) { return MeasureBlockText(text, null); }
        public MeasureInfo MeasureBlockText(string text, C1DocStyle style)
        {
            return FlowText(text, TextLook.Of(this, style ?? Style), float.NaN, float.NaN, false);
        }

        public MeasureInfo MeasureDirectText(string text, object width, object height, C1DocStyle style)
        {
            TextLook look = TextLook.Of(this, style ?? Style);
            SizeF size = look.Measure(text, ToPoints(width, PrintW));
            RectangleF r = new RectangleF(PrintOrigin, new SizeF(Or(ToPoints(width, PrintW), size.Width), Math.Max(size.Height, Or(ToPoints(height, PrintH), 0))));
            return Info(r);
        }

        public MeasureInfo RenderBlock(RenderObject ro) { return Flow(ro, true); }
        public MeasureInfo MeasureBlock(RenderObject ro) { return Flow(ro, false); }

        MeasureInfo Flow(RenderObject ro, bool place)
        {
            RenderText text = ro as RenderText;
            if (text != null)
                return FlowText(text.Text, TextLook.Of(this, text.StyleIfMade), Given(text.FixedWidth(ColumnW)), Given(text.FixedHeight(BodyH)), place);
            RenderImage image = ro as RenderImage;
            if (image != null)
                return FlowImage(image.Image, Given(image.FixedWidth(ColumnW)), Given(image.FixedHeight(BodyH)), image.StyleIfMade, place);
            RenderTable table = ro as RenderTable;
            if (table != null) return FlowTable(table, place);
            RenderPolygon poly = (RenderPolygon)ro;
            PointF o = BodyOrigin;
            ShapeItem shape = PolyItem(poly, new PointF(o.X, o.Y + _y));
            if (place) Page.Items.Add(shape);
            MeasureInfo info = Info(RectangleF.FromLTRB(o.X, o.Y + _y, shape.Bounds.Right, shape.Bounds.Bottom));
            if (place) _y = shape.Bounds.Bottom - o.Y;
            return info;
        }

        MeasureInfo FlowText(string text, TextLook look, float width, float minHeight, bool place)
        {
            text = text ?? "";
            Offsets sp = look.Spacing, pad = look.Padding;
            float w = Or(width, ColumnW - sp.LeftPt - sp.RightPt);
            float innerW = Math.Max(1, w - pad.LeftPt - pad.RightPt);
            float padV = pad.TopPt + pad.BottomPt;
            float y = _y + sp.TopPt;
            RectangleF box = RectangleF.Empty;
            while (true)
            {
                float h = Math.Max(look.Measure(text, innerW).Height + padV, Or(minHeight, 0));
                float room = BodyH - y;
                if (h <= room || !place || (y <= sp.TopPt && room >= BodyH - sp.TopPt && look.Fit(text, innerW, room - padV) == 0))
                {
                    box = Box(sp.LeftPt, y, w, h);
                    if (place) Page.Items.Add(look.Item(text, box, DocumentPageLayerEnum.MainLayer, pad));
                    y += h;
                    break;
                }
                int fit = look.Fit(text, innerW, room - padV);
                if (fit > 0 && fit < text.Length)
                {
                    Page.Items.Add(look.Item(text.Substring(0, fit), Box(sp.LeftPt, y, w, room), DocumentPageLayerEnum.MainLayer, pad));
                    text = text.Substring(fit).TrimStart();
                }
                BreakPage();
                y = _y;
            }
            MeasureInfo info = Info(box);
            if (place) _y = y + sp.BottomPt;
            return info;
        }

        RectangleF Box(float x, float y, float w, float h)
        {
            PointF o = BodyOrigin;
            return new RectangleF(o.X + x, o.Y + y, w, h);
        }

        MeasureInfo FlowImage(Image image, float width, float height, C1DocStyle style, bool place)
        {
            C1DocStyle s = style ?? Style;
            float availW = ColumnW - s.Spacing.LeftPt - s.Spacing.RightPt;
            SizeF size = ImageSize(image, width, height, availW, BodyH);
            float y = _y + s.Spacing.TopPt;
            if (place && y + size.Height > BodyH && _y > 0) { BreakPage(); y = _y + s.Spacing.TopPt; }
            float x = s.Spacing.LeftPt;
            AlignHorzEnum align = TextLook.Of(this, style).AlignHorz;
            if (align == AlignHorzEnum.Center) x += (availW - size.Width) / 2;
            else if (align == AlignHorzEnum.Right) x += availW - size.Width;
            RectangleF box = Box(x, y, size.Width, size.Height);
            if (place)
            {
                Page.Items.Add(new ImageItem { Image = image, Bounds = box });
                _y = y + size.Height + s.Spacing.BottomPt;
            }
            return Info(box);
        }

        /// <summary>An image's size in points: as given, else its own size at its resolution, scaled down to fit.</summary>
        static SizeF ImageSize(Image image, float width, float height, float maxW, float maxH)
        {
            if (image == null) return new SizeF(Or(width, 0), Or(height, 0));
            float dpiX = image.HorizontalResolution > 0 ? image.HorizontalResolution : 96;
            float dpiY = image.VerticalResolution > 0 ? image.VerticalResolution : 96;
            float nw = image.Width * 72f / dpiX, nh = image.Height * 72f / dpiY;
            if (!float.IsNaN(width) && !float.IsNaN(height)) return new SizeF(width, height);
            if (!float.IsNaN(width)) return new SizeF(width, nh * width / nw);
            if (!float.IsNaN(height)) return new SizeF(nw * height / nh, height);
            float k = Math.Min(1, Math.Min(maxW / nw, maxH / nh));
            return new SizeF(nw * k, nh * k);
        }

        MeasureInfo FlowTable(RenderTable table, bool place)
        {
            C1DocStyle s = table.StyleIfMade;
            float left = s == null ? 0 : s.Spacing.LeftPt, right = s == null ? 0 : s.Spacing.RightPt;
            TableLayout layout = new TableLayout(this, table, ColumnW - left - right);
            float top = _y + (s == null ? 0 : s.Spacing.TopPt);
            if (!place) return Info(Box(left, top, layout.Width, layout.TotalHeight));
            RectangleF last = layout.Place(this, left, top, BodyH, () => { BreakPage(); return _y; }, () => Box(0, 0, 0, 0).Location);
            _y = last.Bottom - BodyOrigin.Y + (s == null ? 0 : s.Spacing.BottomPt);
            return Info(last);
        }

        internal void AddItem(PageItem item) { Page.Items.Add(item); }

        // ---- direct rendering ----
        PointF DirectPoint(object x, object y)
        {
            return new PointF(MarginLeft + Or(ToPoints(x, PrintW), 0), MarginTop + Or(ToPoints(y, PrintH), 0));
        }

        MeasureInfo AddDirect(PageItem item)
        {
            item.Layer = PageLayer;
            DirectTarget.Items.Add(item);
            return Info(item.Bounds);
        }

        public MeasureInfo RenderDirectText(object x, object y, string text, object width, object height, C1DocStyle style)
        {
            TextLook look = TextLook.Of(this, style ?? Style);
            PointF p = DirectPoint(x, y);
            float w = ToPoints(width, PrintW);
            SizeF size = look.Measure(text, w);
            RectangleF box = new RectangleF(p, new SizeF(Or(w, size.Width), Or(ToPoints(height, PrintH), size.Height)));
            return AddDirect(look.Item(text, box, PageLayer, look.Padding));
        }

        public MeasureInfo RenderDirectLine(object x1, object y1, object x2, object y2, C1DocStyle style)
        {
            PointF a = DirectPoint(x1, y1), b = DirectPoint(x2, y2);
            return AddDirect(ShapeItem.Line(a.X, a.Y, b.X, b.Y, (style ?? Style).ShapeLine));
        }

        public MeasureInfo RenderDirectRectangle(object x1, object y1, object x2, object y2, object style)
        {
            return AddDirect(Shape(ShapeKind.Rectangle, DirectPoint(x1, y1), DirectPoint(x2, y2), style as C1DocStyle));
        }

        public MeasureInfo RenderDirectEllipse(object x1, object y1, object x2, object y2, C1DocStyle style)
        {
            return AddDirect(Shape(ShapeKind.Ellipse, DirectPoint(x1, y1), DirectPoint(x2, y2), style));
        }

        ShapeItem Shape(ShapeKind kind, PointF a, PointF b, C1DocStyle style)
        {
            C1DocStyle s = style ?? Style;
            LineDef line = s.ShapeLine;
            return new ShapeItem
            {
                Kind = kind, Bounds = RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y)),
                FillColor = s.ShapeFillColor, LineColor = line.Color, LineWidth = line.Empty ? 0 : (float)line.WidthPt
            };
        }

        public MeasureInfo RenderDirectImage(object x, object y, Image image, object width, object height, C1DocStyle style)
        {
            PointF p = DirectPoint(x, y);
            SizeF size = ImageSize(image, ToPoints(width, PrintW), ToPoints(height, PrintH), PrintW, PrintH);
            return AddDirect(new ImageItem { Image = image, Bounds = new RectangleF(p, size) });
        }

        public MeasureInfo RenderDirect(object x, object y, RenderObject ro)
        {
            PointF p = DirectPoint(x, y);
            return Info(PlaceDirect(DirectTarget, ro, p, PrintW - (p.X - MarginLeft), PageLayer));
        }

        RectangleF PlaceDirect(PageData page, RenderObject ro, PointF p, float availW, DocumentPageLayerEnum layer)
        {
            RenderText text = ro as RenderText;
            PageItem item;
            if (text != null)
            {
                TextLook look = TextLook.Of(this, text.StyleIfMade);
                float w = text.FixedWidth(availW);
                SizeF size = look.Measure(text.Text, w > 0 ? w : float.NaN);
                float h = text.FixedHeight(PrintH);
                item = look.Item(text.Text, new RectangleF(p, new SizeF(w > 0 ? w : size.Width, h > 0 ? h : size.Height)), layer);
            }
            else if (ro is RenderImage)
            {
                RenderImage image = (RenderImage)ro;
                float w = image.FixedWidth(availW), h = image.FixedHeight(PrintH);
                SizeF size = ImageSize(image.Image, w > 0 ? w : float.NaN, h > 0 ? h : float.NaN, availW, PrintH);
                item = new ImageItem { Image = image.Image, Bounds = new RectangleF(p, size) };
            }
            else if (ro is RenderTable)
            {
                TableLayout layout = new TableLayout(this, (RenderTable)ro, availW);
                TableItem t = layout.Build(p.X, p.Y);
                t.Layer = layer;
                page.Items.Add(t);
                return t.Bounds;
            }
            else item = PolyItem((RenderPolygon)ro, p);
            item.Layer = layer;
            page.Items.Add(item);
            return item.Bounds;
        }

        ShapeItem PolyItem(RenderPolygon poly, PointF origin)
        {
            PointF[] points = poly.Points.Cast<UnitPoint>()
                .Select(u => new PointF(origin.X + (float)u.XUnit.ToPoints(PrintW), origin.Y + (float)u.YUnit.ToPoints(PrintH))).ToArray();
            if (points.Length == 0) points = new[] { origin };
            C1DocStyle s = poly.StyleIfMade ?? Style;
            LineDef line = s.ShapeLine;
            RectangleF bounds = RectangleF.FromLTRB(points.Min(q => q.X), points.Min(q => q.Y), points.Max(q => q.X), points.Max(q => q.Y));
            return new ShapeItem
            {
                Kind = poly.Closed ? ShapeKind.Polygon : ShapeKind.Polyline, Points = points, Bounds = bounds,
                FillColor = poly.Closed ? s.ShapeFillColor : Color.Transparent, LineColor = line.Color, LineWidth = line.Empty ? 0 : (float)line.WidthPt
            };
        }

        /// <summary>A Graphics to draw on directly at x, y (in pixels at 96 dpi) until RenderDirectGraphicsEnd.</summary>
        public Graphics RenderDirectGraphicsBegin(object x, object y)
        {
            _graphicsAt = DirectPoint(x, y);
            _graphicsImage = new Bitmap(Math.Max(1, (int)(PrintW * 96 / 72)), Math.Max(1, (int)(PrintH * 96 / 72)));
            _graphicsImage.SetResolution(96, 96);
            _graphics = Graphics.FromImage(_graphicsImage);
            return _graphics;
        }

        public void RenderDirectGraphicsEnd()
        {
            if (_graphics == null) return;
            _graphics.Dispose();
            _graphics = null;
            AddDirect(new ImageItem { Image = _graphicsImage, Bounds = new RectangleF(_graphicsAt, new SizeF(_graphicsImage.Width * 0.75f, _graphicsImage.Height * 0.75f)) });
        }

        // ---- controls and grids ----
        public MeasureInfo RenderBlockControlImage(System.Windows.Forms.Control control, object width = null, object height = null, C1DocStyle style = null)
        {
            return FlowImage(ControlPrinter.Image(control), ToPoints(width, ColumnW), ToPoints(height, BodyH), style, true);
        }

        /// <summary>The control's image, then each grid in it printed in full as a table.</summary>
        public MeasureInfo RenderBlockControlSmart(System.Windows.Forms.Control control)
        {
            MeasureInfo info = RenderBlockControlImage(control);
            foreach (System.Windows.Forms.Control grid in ControlPrinter.Grids(control))
                info = RenderBlockC1Printable(grid);
            return info;
        }

        public MeasureInfo RenderBlockC1Printable(object grid, object width = null, object height = null, object printInfo = null, C1DocStyle style = null)
        {
            if (grid is IPrintableGrid) return ((IPrintableGrid)grid).Render(this, Or(ToPoints(width, ColumnW), ColumnW), Or(ToPoints(height, BodyH), BodyH));
            RenderTable table = ControlPrinter.Table(this, grid, printInfo as ControlPrinters.DataGridPrintInfo, style);
            float w = ToPoints(width, ColumnW);
            if (!float.IsNaN(w)) table.WidthUnit = new Unit(w, UnitTypeEnum.Points);
            table.AutoWidth = float.IsNaN(w);
            return FlowTable(table, true);
        }

        /// <summary>The text of the topmost text item at a point (in points) of a page, or null.</summary>
        internal string TextAt(int page, PointF point)
        {
            TextItem item = Pages[page].Items.OfType<TextItem>().LastOrDefault(t => t.Bounds.Contains(point));
            return item == null ? null : item.Text;
        }

        /// <summary>The texts on a page (counting from 0), page numbers filled in, each with its area in the
        /// default unit from the top left of the printable area.</summary>
        public IList<KeyValuePair<string, RectangleF>> PageTexts(int page)
        {
            return Pages[page].Items.SelectMany(i => i is TableItem ? ((TableItem)i).Parts : new List<PageItem> { i }).OfType<TextItem>()
                .Select(t => new KeyValuePair<string, RectangleF>(PageItem.Fill(t.Text, page + 1, Pages.Count), ToDefault(t.Bounds))).ToList();
        }

        /// <summary>An area of a page (in points) in the default unit from the top left of the printable area.</summary>
        internal RectangleF ToDefault(RectangleF pageRect)
        {
            float k = (float)Unit.PointsPer(DefaultUnit);
            return new RectangleF((pageRect.X - MarginLeft) / k, (pageRect.Y - MarginTop) / k, pageRect.Width / k, pageRect.Height / k);
        }

        // ---- output ----
        /// <summary>The page (counting from 0) drawn into a bitmap at the given resolution.</summary>
        internal Bitmap PageImage(int index, float dpi)
        {
            PageData page = Pages[index];
            Bitmap bmp = new Bitmap(Math.Max(1, (int)(page.Size.Width * dpi / 72)), Math.Max(1, (int)(page.Size.Height * dpi / 72)));
            bmp.SetResolution(dpi, dpi);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                page.Draw(g, dpi / 72, index + 1, Pages.Count);
            }
            return bmp;
        }

        /// <summary>Prints pages from..to (counting from 1) through a System.Drawing.Printing.PrintDocument.</summary>
        internal void Print(DocumentPrinterSettings printer, DocumentPageSettings pageSettings, int from, int to)
        {
            if (Pages.Count == 0) return;
            from = Math.Max(1, from);
            to = to < 1 || to > Pages.Count ? Pages.Count : to;
            using (PrintDocument pd = new PrintDocument())
            {
                pd.DocumentName = string.IsNullOrEmpty(DocumentName) ? "Document" : DocumentName;
                pd.PrinterSettings.PrinterName = printer.TargetPrinter();
                pd.PrinterSettings.Copies = printer.Copies;
                pd.PrinterSettings.Collate = printer.Collate;
                try
                {
                    pd.PrinterSettings.Duplex = printer.Duplex;
                    pageSettings.CopyTo(pd.DefaultPageSettings);
                }
                catch (InvalidPrinterException) { }
                int next = from - 1;
                pd.PrintPage += (s, e) =>
                {
                    Pages[next].Draw(e.Graphics, 0, next + 1, Pages.Count);
                    next++;
                    e.HasMorePages = next < to;
                };
                pd.PrintController = new StandardPrintController();
                pd.Print();
            }
        }

        [Serializable]
        class SavedDocument
        {
            public string Name;
            public List<PageData> Pages;
            public List<OutlineEntry> Outline;
        }

        /// <summary>Saves the document in the stand-in's own file format.</summary>
        public void Save(string fileName)
        {
            using (FileStream f = File.Create(fileName))
                new BinaryFormatter().Serialize(f, new SavedDocument { Name = DocumentName, Pages = Pages, Outline = Outline });
        }

        /// <summary>
        /// This stub reads back only a file written by its own Save, by deserializing it with
        /// BinaryFormatter, unlike the library, whose Load reads its C1D document files.
        /// </summary>
        public void Load(string fileName)
        {
            using (FileStream f = File.OpenRead(fileName))
            {
                SavedDocument d = (SavedDocument)new BinaryFormatter().Deserialize(f);
                DocumentName = d.Name;
                Pages = d.Pages;
                Outline = d.Outline;
            }
            OnChanged();
        }
    }
}
