// Stand-in for the C1.C1PrintDocument library (not available here): styles, lines and alignments.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace C1.C1PrintDocument
{
    public enum AlignHorzEnum { Left = 0, Near = 0, Center = 1, Right = 2, Far = 2, Justify = 3, Justified = 3, General = 4 }
    public enum AlignVertEnum { Top = 0, Near = 0, Center = 1, Middle = 1, Bottom = 2, Baseline = 3 }
    public enum ImageAlignHorzEnum { Left, Center, Right }
    public enum ImageAlignVertEnum { Top, Middle, Bottom }

    [Serializable]
    public class LineDef
    {
        public LineDef() : this(Color.Black, 1) { }
        public LineDef(Color color, double widthPt) { Color = color; WidthPt = widthPt; }
        public Color Color { get; set; }
        double _widthPt;
        /// <summary>A width above 0 shows a line that was empty.</summary>
        public double WidthPt { get { return _widthPt; } set { _widthPt = value; if (value > 0) Empty = false; } }
        public bool Empty { get; set; }
        internal bool Visible { get { return !Empty && WidthPt > 0 && Color.A > 0; } }
        internal LineDef Copy() { return (LineDef)MemberwiseClone(); }
        internal static LineDef None() { return new LineDef { Empty = true }; }
    }

    [Serializable]
    public class ImageAlignDef
    {
        public bool BestFit { get; set; }
        public bool KeepAspectRatio { get; set; } = true;
        public bool StretchHorz { get; set; }
        public bool StretchVert { get; set; }
        public bool TileHorz { get; set; }
        public bool TileVert { get; set; }
        public ImageAlignHorzEnum AlignHorz { get; set; }
        public ImageAlignVertEnum AlignVert { get; set; }
        internal ImageAlignDef Copy() { return (ImageAlignDef)MemberwiseClone(); }
    }

    /// <summary>Four lengths (spacing or padding) in the document's default unit.</summary>
    public class Offsets
    {
        readonly C1DocStyle _owner;
        /// <summary>A bare number given as a unit string is in the document's default unit.</summary>
        internal Offsets(C1DocStyle owner) { _owner = owner; All = 0; }
        public Unit TopUnit { get; set; }
        public Unit BottomUnit { get; set; }
        public Unit LeftUnit { get; set; }
        public Unit RightUnit { get; set; }
        public double Top { get { return Get(TopUnit); } set { TopUnit = Make(value); } }
        public double Bottom { get { return Get(BottomUnit); } set { BottomUnit = Make(value); } }
        public double Left { get { return Get(LeftUnit); } set { LeftUnit = Make(value); } }
        public double Right { get { return Get(RightUnit); } set { RightUnit = Make(value); } }
        public double All { set { Top = Bottom = Left = Right = value; } }

        double Get(Unit u) { return u.ToPoints(0) / Unit.PointsPer(_owner.Unit); }
        Unit Make(double v) { return new Unit(v, _owner.Unit); }
        internal float TopPt { get { return (float)TopUnit.ToPoints(0); } }
        internal float BottomPt { get { return (float)BottomUnit.ToPoints(0); } }
        internal float LeftPt { get { return (float)LeftUnit.ToPoints(0); } }
        internal float RightPt { get { return (float)RightUnit.ToPoints(0); } }
        internal void CopyFrom(Offsets o) { TopUnit = Copy(o.TopUnit); BottomUnit = Copy(o.BottomUnit); LeftUnit = Copy(o.LeftUnit); RightUnit = Copy(o.RightUnit); }
        static Unit Copy(Unit u) { return new Unit(u.Value, u.Type); }
    }

    public class Borders
    {
        LineDef _top = LineDef.None(), _bottom = LineDef.None(), _left = LineDef.None(), _right = LineDef.None();
        public LineDef Top { get { return _top; } set { _top = Copy(value); } }
        public LineDef Bottom { get { return _bottom; } set { _bottom = Copy(value); } }
        public LineDef Left { get { return _left; } set { _left = Copy(value); } }
        public LineDef Right { get { return _right; } set { _right = Copy(value); } }
        public LineDef All { set { Top = value; Bottom = value; Left = value; Right = value; } }
        public bool AllEmpty { set { _top.Empty = _bottom.Empty = _left.Empty = _right.Empty = value; } }
        static LineDef Copy(LineDef l) { return l == null ? LineDef.None() : l.Copy(); }
        internal void CopyFrom(Borders b) { Top = b.Top; Bottom = b.Bottom; Left = b.Left; Right = b.Right; }
    }

    /// <summary>
    /// A style. Values not set here come from the style it was made from, then from the
    /// document's style. Lines, spacing, padding and borders belong to each style (copied when it is made).
    /// </summary>
    public class C1DocStyle
    {
        readonly Dictionary<string, object> _own = new Dictionary<string, object>();
        internal readonly C1PrintDocument Document;
        internal readonly C1DocStyle Parent;
        LineDef _shapeLine, _tableVert, _tableHorz;
        ImageAlignDef _imageAlign;

        public C1DocStyle(C1PrintDocument doc) : this(doc, doc == null ? null : doc.Style, true) { }
        public C1DocStyle(C1DocStyle style) : this(style.Document, style, true) { }

        internal C1DocStyle(C1PrintDocument doc, C1DocStyle parent, bool copyParts)
        {
            Document = doc;
            Parent = parent;
            Spacing = new Offsets(this);
            Padding = new Offsets(this);
            Borders = new Borders();
            if (copyParts && parent != null)
            {
                _shapeLine = parent.ShapeLine.Copy();
                _tableVert = parent.BorderTableVert.Copy();
                _tableHorz = parent.BorderTableHorz.Copy();
                _imageAlign = parent.ImageAlign.Copy();
                Spacing.CopyFrom(parent.Spacing);
                Padding.CopyFrom(parent.Padding);
                Borders.CopyFrom(parent.Borders);
            }
            else
            {
                _shapeLine = new LineDef(Color.Black, 1);
                _tableVert = new LineDef(Color.Black, 0.5);
                _tableHorz = new LineDef(Color.Black, 0.5);
                _imageAlign = new ImageAlignDef();
            }
        }

        internal UnitTypeEnum Unit { get { return Document == null ? UnitTypeEnum.Points : Document.DefaultUnit; } }

        public Font Font { get { return Get("Font", DefaultFont); } set { _own["Font"] = value; } }
        public Color TextColor { get { return Get("TextColor", Color.Black); } set { _own["TextColor"] = value; } }
        public Color BackColor { get { return Get("BackColor", Color.Transparent); } set { _own["BackColor"] = value; } }
        public Color ShapeFillColor { get { return Get("ShapeFillColor", Color.Transparent); } set { _own["ShapeFillColor"] = value; } }
        public float LineSpacing { get { return Get("LineSpacing", 100f); } set { _own["LineSpacing"] = value; } }
        public AlignHorzEnum TextAlignHorz { get { return Get("TextAlignHorz", AlignHorzEnum.Left); } set { _own["TextAlignHorz"] = value; } }
        public AlignVertEnum TextAlignVert { get { return Get("TextAlignVert", AlignVertEnum.Top); } set { _own["TextAlignVert"] = value; } }
        public AlignVertEnum AlignChildrenVert { get { return Get("AlignChildrenVert", AlignVertEnum.Top); } set { _own["AlignChildrenVert"] = value; } }
        public bool WordWrap { get { return Get("WordWrap", true); } set { _own["WordWrap"] = value; } }

        public LineDef ShapeLine { get { return _shapeLine; } set { _shapeLine = value == null ? LineDef.None() : value.Copy(); } }
        public LineDef BorderTableVert { get { return _tableVert; } set { _tableVert = value == null ? LineDef.None() : value.Copy(); } }
        public LineDef BorderTableHorz { get { return _tableHorz; } set { _tableHorz = value == null ? LineDef.None() : value.Copy(); } }
        public ImageAlignDef ImageAlign { get { return _imageAlign; } set { _imageAlign = value == null ? new ImageAlignDef() : value.Copy(); } }
        public Offsets Spacing { get; private set; }
        public Offsets Padding { get; private set; }
        public Borders Borders { get; private set; }

        internal static Font DefaultFont = new Font("Arial", 10f);

        T Get<T>(string key, T fallback)
        {
            object v;
            if (TryGet(key, false, out v)) return (T)v;
            C1DocStyle root = Document == null ? null : Document.Style;
            if (root != null && root != this && root.TryGet(key, true, out v)) return (T)v;
            return fallback;
        }

        /// <summary>The value set on this style or the styles it was made from (not the document's style unless asked).</summary>
        internal bool TryGet(string key, bool includeDocument, out object value)
        {
            for (C1DocStyle s = this; s != null; s = s.Parent)
            {
                if (!includeDocument && Document != null && s == Document.Style && s != this) break;
                if (s._own.TryGetValue(key, out value)) return true;
            }
            value = null;
            return false;
        }

        /// <summary>A value looked up along a chain of styles, most specific first, then the document's style.</summary>
        internal static T Resolve<T>(string key, T fallback, C1PrintDocument doc, params C1DocStyle[] chain)
        {
            object v;
            foreach (C1DocStyle s in chain)
                if (s != null && s.TryGet(key, false, out v)) return (T)v;
            if (doc != null && doc.Style.TryGet(key, true, out v)) return (T)v;
            return fallback;
        }
    }
}
