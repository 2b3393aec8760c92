// Stand-in for the C1.C1PrintDocument library (not available here): text measured with System.Drawing.
using System;
using System.Drawing;
using System.Linq;

namespace C1.C1PrintDocument
{
    /// <summary>The text properties that a chain of styles gives, most specific style first.</summary>
    internal class TextLook
    {
        public Font Font;
        public Color Color, Back;
        public AlignHorzEnum AlignHorz;
        public AlignVertEnum AlignVert;
        public bool Wrap;
        public Offsets Spacing, Padding;

        static readonly Graphics Measurer = MakeMeasurer();

        static Graphics MakeMeasurer()
        {
            Graphics g = Graphics.FromImage(new Bitmap(1, 1));
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            return g;
        }

        public static TextLook Of(C1PrintDocument doc, params C1DocStyle[] chain)
        {
            C1DocStyle first = chain.FirstOrDefault(s => s != null) ?? doc.Style;
            return new TextLook
            {
                Font = C1DocStyle.Resolve("Font", C1DocStyle.DefaultFont, doc, chain),
                Color = C1DocStyle.Resolve("TextColor", Color.Black, doc, chain),
                Back = C1DocStyle.Resolve("BackColor", Color.Transparent, doc, chain),
                AlignHorz = C1DocStyle.Resolve("TextAlignHorz", AlignHorzEnum.Left, doc, chain),
                AlignVert = C1DocStyle.Resolve("AlignChildrenVert", C1DocStyle.Resolve("TextAlignVert", AlignVertEnum.Top, doc, chain), doc, chain),
                Wrap = C1DocStyle.Resolve("WordWrap", true, doc, chain),
                Spacing = first.Spacing,
                Padding = first.Padding,
            };
        }

        static string Sample(string text)
        {
            string s = (text ?? "").Replace("[@@PageNo@@]", "00").Replace("[@@PageCount@@]", "00");
            return s.Length == 0 ? " " : s;
        }

        /// <summary>The text's size in points (measured with the font sized in pixels, one to a point), wrapped at width (not wrapped when width is NaN).</summary>
        public SizeF Measure(string text, float width)
        {
            lock (Measurer)
                using (StringFormat f = TextItem.Format(AlignHorz, AlignVert, Wrap, false))
                using (Font font = TextItem.PixelFont(Font, 1))
                {
                    SizeF s = float.IsNaN(width) || !Wrap ? Measurer.MeasureString(Sample(text), font, new PointF(0, 0), f)
                        : Measurer.MeasureString(Sample(text), font, new SizeF(width, 100000f), f);
                    return new SizeF((float)Math.Ceiling(s.Width) + 2, (float)Math.Ceiling(Math.Max(s.Height, Font.SizeInPoints * 1.1f)));
                }
        }

        /// <summary>How many characters of text fit into width x height.</summary>
        public int Fit(string text, float width, float height)
        {
            if (height <= 0 || string.IsNullOrEmpty(text)) return 0;
            int chars, lines;
            lock (Measurer)
                using (StringFormat f = TextItem.Format(AlignHorz, AlignVertEnum.Top, Wrap, true))
                using (Font font = TextItem.PixelFont(Font, 1))
                    Measurer.MeasureString(text, font, new SizeF(width, height), f, out chars, out lines);
            return chars;
        }

        public TextItem Item(string text, RectangleF box, DocumentPageLayerEnum layer, Offsets padding = null)
        {
            RectangleF r = box;
            if (padding != null)
                r = RectangleF.FromLTRB(box.Left + padding.LeftPt, box.Top + padding.TopPt, box.Right - padding.RightPt, box.Bottom - padding.BottomPt);
            return new TextItem
            {
                Text = text ?? "", Font = Font, Color = Color, Back = Back, AlignHorz = AlignHorz, AlignVert = AlignVert,
                WordWrap = Wrap, Bounds = r, Layer = layer
            };
        }
    }
}
