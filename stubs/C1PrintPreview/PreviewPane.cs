// Stand-in for the C1.Win.C1PrintPreview library (not available here): the scrolling pane that shows
// the page images.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1PrintPreview
{
    public class PreviewPane : ScrollableControl
    {
        const int Gap = 10;
        readonly C1PrintPreview _owner;
        readonly Dictionary<int, Bitmap> _cache = new Dictionary<int, Bitmap>();
        float _cacheZoom;
        ZoomModeEnum _zoomMode = ZoomModeEnum.PageWidth;
        float _zoomPercent = 100;

        internal PreviewPane(C1PrintPreview owner)
        {
            _owner = owner;
            AutoScroll = true;
            DoubleBuffered = true;
            BackColor = SystemColors.AppWorkspace;
            MaxZoomFactor = 5;
            MinZoomFactor = 0.1f;
            ZoomSteps = new int[] { 25, 50, 75, 100, 150, 200, 400 };
            Rows = 2;
            Cols = 2;
        }

        public float MaxZoomFactor { get; set; }
        public float MinZoomFactor { get; set; }
        public int[] ZoomSteps { get; set; }
        public int Rows { get; set; }
        public int Cols { get; set; }

        public ZoomModeEnum ZoomMode
        {
            get { return _zoomMode; }
            set { _zoomMode = value; Relayout(); }
        }

        /// <summary>The zoom in percent; setting it switches to Percentage mode.</summary>
        public float ZoomPercent
        {
            get { return Zoom * 100; }
            set
            {
                _zoomPercent = Math.Max(MinZoomFactor * 100, Math.Min(MaxZoomFactor * 100, value));
                _zoomMode = ZoomModeEnum.Percentage;
                Relayout();
            }
        }

        C1PrintDocument.C1PrintDocument Doc { get { return _owner.Document; } }
        int PageCount { get { return _owner.PageCount; } }

        /// <summary>A page's size in pixels at 96 dpi.</summary>
        SizeF PageSize(int index) { SizeF s = Doc.Pages[index].Size; return new SizeF(s.Width * 96 / 72, s.Height * 96 / 72); }

        int PagesPerRow
        {
            get
            {
                switch (_zoomMode)
                {
                    case ZoomModeEnum.TwoPages: return 2;
                    case ZoomModeEnum.Thumbnail: case ZoomModeEnum.FitThumbnail: return Math.Max(1, Cols);
                    default: return 1;
                }
            }
        }

        float Zoom
        {
            get
            {
                if (Doc == null || PageCount == 0) return _zoomMode == ZoomModeEnum.Percentage ? _zoomPercent / 100 : 1;
                SizeF page = PageSize(0);
                float w = Math.Max(50, ClientSize.Width - 2 * Gap - SystemInformation.VerticalScrollBarWidth), h = Math.Max(50, ClientSize.Height - 2 * Gap);
                int per = PagesPerRow;
                switch (_zoomMode)
                {
                    case ZoomModeEnum.ActualSize: return 1;
                    case ZoomModeEnum.Percentage: return _zoomPercent / 100;
                    case ZoomModeEnum.PageWidth: return w / page.Width;
                    case ZoomModeEnum.Thumbnail: case ZoomModeEnum.FitThumbnail:
                        return Math.Min((w - Gap * (per - 1)) / per / page.Width, (h - Gap * (Math.Max(1, Rows) - 1)) / Math.Max(1, Rows) / page.Height);
                    default: return Math.Min((w - Gap * (per - 1)) / per / page.Width, h / page.Height);
                }
            }
        }

        /// <summary>Where page index is shown, in client coordinates.</summary>
        Rectangle PageRect(int index)
        {
            float z = Zoom;
            SizeF page = PageSize(0);
            int per = PagesPerRow;
            int w = (int)(page.Width * z), h = (int)(page.Height * z);
            int rowWidth = per * w + (per - 1) * Gap;
            int left = Math.Max(Gap, (ClientSize.Width - rowWidth) / 2);
            SizeF own = PageSize(index);
            return new Rectangle(left + (index % per) * (w + Gap) + AutoScrollPosition.X, Gap + (index / per) * (h + Gap) + AutoScrollPosition.Y,
                (int)(own.Width * z), (int)(own.Height * z));
        }

        internal void Reset()
        {
            Redraw();
            Relayout();
            AutoScrollPosition = Point.Empty;
        }

        /// <summary>Drops the page images, to draw them anew.</summary>
        internal void Redraw()
        {
            foreach (Bitmap b in _cache.Values) b.Dispose();
            _cache.Clear();
            Invalidate();
        }

        void Relayout()
        {
            if (Doc == null || PageCount == 0) { AutoScrollMinSize = Size.Empty; Invalidate(); return; }
            Rectangle last = PageRect(PageCount - 1);
            int per = PagesPerRow, w = (int)(PageSize(0).Width * Zoom);
            AutoScrollMinSize = new Size(per * w + (per + 1) * Gap, last.Bottom - AutoScrollPosition.Y + Gap);
            Invalidate();
        }

        internal void ScrollToPage(int index)
        {
            if (Doc == null || index < 0 || index >= PageCount) return;
            Rectangle r = PageRect(index);
            AutoScrollPosition = new Point(-AutoScrollPosition.X, r.Top - AutoScrollPosition.Y - Gap);
            Invalidate();
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); Relayout(); }

        protected override void OnScroll(ScrollEventArgs se)
        {
            base.OnScroll(se);
            FollowScroll();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            FollowScroll();
        }

        /// <summary>Repaints after scrolling, and makes the page shown in the upper third the start page.</summary>
        void FollowScroll()
        {
            Invalidate();
            int top = PageIdxAtPoint(ClientSize.Width / 2, ClientSize.Height / 3);
            if (top >= 0) _owner.SetStartPageFromScroll(top + 1);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Doc == null) return;
            float z = Zoom;
            if (z != _cacheZoom) { foreach (Bitmap b in _cache.Values) b.Dispose(); _cache.Clear(); _cacheZoom = z; }
            for (int i = 0; i < PageCount; i++)
            {
                Rectangle r = PageRect(i);
                if (!r.IntersectsWith(e.ClipRectangle)) continue;
                Bitmap image;
                if (!_cache.TryGetValue(i, out image)) _cache[i] = image = Doc.PageImage(i, 96 * z);
                e.Graphics.FillRectangle(Brushes.DimGray, r.X + 3, r.Y + 3, r.Width, r.Height);
                e.Graphics.DrawImage(image, r);
                e.Graphics.DrawRectangle(Pens.Black, r);
            }
        }

        /// <summary>The page (counting from 0) under a client point, or -1.</summary>
        public int PageIdxAtPoint(int x, int y)
        {
            for (int i = 0; Doc != null && i < PageCount; i++)
                if (PageRect(i).Contains(x, y)) return i;
            return -1;
        }

        /// <summary>A client point as a point on its page in pixels at 96 dpi; page gets its index and image.</summary>
        public PointF ClientToDocumentPage(Point point, ref Image pageImage, ref int page)
        {
            page = PageIdxAtPoint(point.X, point.Y);
            if (page < 0) return PointF.Empty;
            Rectangle r = PageRect(page);
            pageImage = _owner.Pages[page].PageImage;
            float z = Zoom;
            return new PointF((point.X - r.X) / z, (point.Y - r.Y) / z);
        }

        /// <summary>A point on a page (pixels at 96 dpi) as a client point.</summary>
        public Point DocumentPageToClient(int page, PointF point)
        {
            if (Doc == null || page < 0 || page >= PageCount) return Point.Empty;
            Rectangle r = PageRect(page);
            float z = Zoom;
            return new Point((int)(r.X + point.X * z), (int)(r.Y + point.Y * z));
        }

        /// <summary>The text of the item shown at a client point, or Nothing.</summary>
        public object FindDrawelAtPoint(object x, object y)
        {
            Image image = null;
            int page = -1;
            PointF p = ClientToDocumentPage(new Point(Convert.ToInt32(x), Convert.ToInt32(y)), ref image, ref page);
            return page < 0 ? null : Doc.TextAt(page, new PointF(p.X * 72 / 96, p.Y * 72 / 96));
        }
    }
}
