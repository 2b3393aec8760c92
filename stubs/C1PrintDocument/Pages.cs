// Stand-in for the C1.C1PrintDocument library (not available here): a document is kept as pages of
// placed items (in points, from the page's top left corner), drawn on any Graphics.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Text;

namespace C1.C1PrintDocument
{
    [Serializable]
    internal class PageData
    {
        public SizeF Size;
        public readonly List<PageItem> Items = new List<PageItem>();

        /// <summary>Draws the page on g in pixels, k pixels to a point (libgdiplus places text in
        /// bitmaps otherwise than shapes under page units or transforms); with k = 0 in points (printing).</summary>
        public void Draw(Graphics g, float k, int pageNo, int pageCount)
        {
            g.PageUnit = k == 0 ? GraphicsUnit.Point : GraphicsUnit.Pixel;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            foreach (PageItem item in Items.OrderBy(i => LayerOrder(i.Layer)).ToList())
                item.Draw(g, k, pageNo, pageCount);
        }

        static int LayerOrder(DocumentPageLayerEnum layer)
        {
            switch (layer)
            {
                case DocumentPageLayerEnum.Background: return 0;
                case DocumentPageLayerEnum.NearestBelow: return 1;
                case DocumentPageLayerEnum.MainLayer: return 2;
                case DocumentPageLayerEnum.Foreground: return 3;
                case DocumentPageLayerEnum.OverContent: return 4;
                default: return 5;
            }
        }
    }

    [Serializable]
    internal abstract class PageItem
    {
        public DocumentPageLayerEnum Layer = DocumentPageLayerEnum.MainLayer;
        public RectangleF Bounds;
        public abstract void Draw(Graphics g, float k, int pageNo, int pageCount);

        internal static RectangleF Scale(RectangleF r, float k) { return k == 0 ? r : new RectangleF(r.X * k, r.Y * k, r.Width * k, r.Height * k); }
        /// <summary>The item as HTML, or null when it has none.</summary>
        public virtual string Html(int pageNo, int pageCount) { return null; }

        internal static string Fill(string text, int pageNo, int pageCount)
        {
            return text.Replace("[@@PageNo@@]", pageNo.ToString()).Replace("[@@PageCount@@]", pageCount.ToString());
        }
    }

    [Serializable]
    internal class TextItem : PageItem
    {
        public string Text;
        public Font Font;
        public Color Color, Back;
        public AlignHorzEnum AlignHorz;
        public AlignVertEnum AlignVert;
        public bool WordWrap = true;

        public override void Draw(Graphics g, float k, int pageNo, int pageCount)
        {
            RectangleF r = Scale(Bounds, k);
            if (Back.A > 0)
                using (Brush b = new SolidBrush(Back)) g.FillRectangle(b, r);
            using (Brush b = new SolidBrush(Color))
            using (Font font = k == 0 ? PrintFont(Font) : PixelFont(Font, k))
            using (StringFormat f = Format(AlignHorz, AlignVert, WordWrap, false))
            {
                // libgdiplus draws no line that the box cannot hold whole: a box a rounding too short keeps its line
                float line = font.GetHeight(g);
                if (r.Height < line) r.Height = line + 1;
                // glyphs drawn small take more room than measured: top-aligned text may run on below its box
                if (AlignVert == AlignVertEnum.Top) r.Height *= 1.5f;
                g.DrawString(Fill(Text, pageNo, pageCount), font, b, r, f);
            }
        }

        /// <summary>The font for a printer page measured in points: libgdiplus draws fonts there at
        /// 96/72 of their size.</summary>
        internal static Font PrintFont(Font font)
        {
            return new Font(font.FontFamily, font.SizeInPoints * 72f / 96f, font.Style, GraphicsUnit.Point);
        }

        /// <summary>The font with its size in pixels, k pixels to a point.</summary>
        internal static Font PixelFont(Font font, float k)
        {
            return new Font(font.FontFamily, Math.Max(0.1f, font.SizeInPoints * k), font.Style, GraphicsUnit.Pixel);
        }

        public override string Html(int pageNo, int pageCount)
        {
            return "<p>" + Encode(Fill(Text, pageNo, pageCount)) + "</p>";
        }

        internal static StringFormat Format(AlignHorzEnum h, AlignVertEnum v, bool wrap, bool wholeLines)
        {
            StringFormat f = new StringFormat(StringFormat.GenericTypographic);
            f.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
            if (wholeLines) f.FormatFlags |= StringFormatFlags.LineLimit;
            if (!wrap) f.FormatFlags |= StringFormatFlags.NoWrap;
            f.Trimming = StringTrimming.None;
            f.Alignment = h == AlignHorzEnum.Center ? StringAlignment.Center : h == AlignHorzEnum.Right ? StringAlignment.Far : StringAlignment.Near;
            f.LineAlignment = v == AlignVertEnum.Center ? StringAlignment.Center : v == AlignVertEnum.Bottom ? StringAlignment.Far : StringAlignment.Near;
            return f;
        }

        internal static string Encode(string s)
        {
            return System.Net.WebUtility.HtmlEncode(s ?? "").Replace("\r\n", "<br>").Replace("\n", "<br>");
        }
    }

    internal enum ShapeKind { Line, Rectangle, Ellipse, Polygon, Polyline }

    [Serializable]
    internal class ShapeItem : PageItem
    {
        public ShapeKind Kind;
        public PointF[] Points;
        public Color LineColor, FillColor;
        public float LineWidth;

        public override void Draw(Graphics g, float k, int pageNo, int pageCount)
        {
            RectangleF r = Scale(Bounds, k);
            PointF[] points = Points == null || k == 0 ? Points : Array.ConvertAll(Points, q => new PointF(q.X * k, q.Y * k));
            if (FillColor.A > 0 && Kind != ShapeKind.Line && Kind != ShapeKind.Polyline)
                using (Brush b = new SolidBrush(FillColor))
                {
                    if (Kind == ShapeKind.Rectangle) g.FillRectangle(b, r);
                    else if (Kind == ShapeKind.Ellipse) g.FillEllipse(b, r);
                    else g.FillPolygon(b, points);
                }
            if (LineWidth <= 0 || LineColor.A == 0) return;
            using (Pen p = new Pen(LineColor, k == 0 ? LineWidth : Math.Max(1, LineWidth * k)))
            {
                switch (Kind)
                {
                    case ShapeKind.Line: g.DrawLine(p, points[0], points[1]); break;
                    case ShapeKind.Rectangle: g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height); break;
                    case ShapeKind.Ellipse: g.DrawEllipse(p, r); break;
                    case ShapeKind.Polygon: g.DrawPolygon(p, points); break;
                    default: g.DrawLines(p, points); break;
                }
            }
        }

        internal static ShapeItem Line(float x1, float y1, float x2, float y2, LineDef line)
        {
            return new ShapeItem
            {
                Kind = ShapeKind.Line, Points = new[] { new PointF(x1, y1), new PointF(x2, y2) },
                Bounds = RectangleF.FromLTRB(Math.Min(x1, x2), Math.Min(y1, y2), Math.Max(x1, x2), Math.Max(y1, y2)),
                LineColor = line.Color, LineWidth = (float)line.WidthPt
            };
        }
    }

    [Serializable]
    internal class ImageItem : PageItem
    {
        public Image Image;
        public bool Tile;

        public override void Draw(Graphics g, float k, int pageNo, int pageCount)
        {
            if (Image == null) return;
            RectangleF r = Scale(Bounds, k);
            if (Tile)
                using (TextureBrush b = new TextureBrush(Image))
                {
                    b.TranslateTransform(r.X, r.Y);
                    g.FillRectangle(b, r);
                }
            else g.DrawImage(Image, r);
        }
    }

    /// <summary>A table: its cells' items, and its rows' texts with their column and row spans for HTML.</summary>
    [Serializable]
    internal class TableItem : PageItem
    {
        public readonly List<PageItem> Parts = new List<PageItem>();
        public readonly List<List<Tuple<string, int, int>>> Rows = new List<List<Tuple<string, int, int>>>();

        public override void Draw(Graphics g, float k, int pageNo, int pageCount)
        {
            foreach (PageItem p in Parts) p.Draw(g, k, pageNo, pageCount);
        }

        public override string Html(int pageNo, int pageCount)
        {
            StringBuilder sb = new StringBuilder("<table border=\"1\" cellspacing=\"0\">");
            foreach (List<Tuple<string, int, int>> row in Rows)
            {
                sb.Append("<tr>");
                foreach (Tuple<string, int, int> cell in row)
                    sb.Append("<td").Append(cell.Item2 > 1 ? " colspan=\"" + cell.Item2 + "\"" : "").Append(cell.Item3 > 1 ? " rowspan=\"" + cell.Item3 + "\"" : "")
                        .Append(">").Append(TextItem.Encode(Fill(cell.Item1, pageNo, pageCount))).Append("</td>");
                sb.Append("</tr>");
            }
            return sb.Append("</table>").ToString();
        }
    }
}
