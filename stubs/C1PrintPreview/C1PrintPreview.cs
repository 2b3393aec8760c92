// Stand-in for the C1.Win.C1PrintPreview library (not available here): a control that shows a
// C1PrintDocument's pages as images with zoom modes, page navigation, an outline and a toolbar
// whose print button (Buttons(2)) prints.
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using C1.C1PrintDocument;
using C1.C1PrintDocument.Util;

namespace C1.Win.C1PrintPreview
{
    public enum ZoomModeEnum { Percentage, ActualSize, Thumbnail, WholePage, FitThumbnail, PageWidth, TwoPages }

    public class PageChangedArgs : EventArgs
    {
        internal PageChangedArgs(int pageIdx) { PageIdx = pageIdx; }
        /// <summary>The page now shown, counting from 0.</summary>
        public int PageIdx { get; private set; }
    }

    public delegate void PageChangedEventHandler(object sender, PageChangedArgs e);

    public class PreviewToolBarButton : ToolBarButton
    {
        public PreviewToolBarButton() { }
        internal PreviewToolBarButton(string text, Action action) : base(text) { Action = action; }
        internal Action Action;
    }

    /// <summary>A page of the shown document.</summary>
    public class PreviewPage
    {
        internal readonly C1PrintPreview Owner;
        internal readonly int Index;
        internal PreviewPage(C1PrintPreview owner, int index) { Owner = owner; Index = index; }
        /// <summary>The page drawn at 96 dpi.</summary>
        public Image PageImage { get { return Owner.Document.PageImage(Index, 96); } }
    }

    public class PreviewPageCollection
    {
        readonly C1PrintPreview _owner;
        internal PreviewPageCollection(C1PrintPreview owner) { _owner = owner; }
        public PreviewPage this[int index]
        {
            get
            {
                if (index < 0 || index >= _owner.PageCount) throw new ArgumentOutOfRangeException("index");
                return new PreviewPage(_owner, index);
            }
        }
    }

    public class NavigationBar : Panel
    {
        internal readonly TreeView Outline = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        public NavigationBar()
        {
            ThumbnailsView = new ListView { Dock = DockStyle.Bottom, Height = 160, View = View.List, Visible = false };
            Controls.Add(Outline);
            Controls.Add(ThumbnailsView);
            Width = 180;
            Dock = DockStyle.Left;
        }
        public ListView ThumbnailsView { get; private set; }
    }

    public class C1PrintPreview : UserControl
    {
        C1PrintDocument.C1PrintDocument _document;
        int _startPage = 1;

        public C1PrintPreview()
        {
            PreviewPane = new PreviewPane(this) { Dock = DockStyle.Fill };
            NavigationBar = new NavigationBar { Visible = false };
            ToolBar = new ToolBar { Dock = DockStyle.Top, Appearance = ToolBarAppearance.Flat, TextAlign = ToolBarTextAlign.Right, ShowToolTips = true, Font = Control.DefaultFont };
            ToolBar.Buttons.AddRange(new ToolBarButton[]
            {
                new PreviewToolBarButton("Outline", () => NavigationBar.Visible = !NavigationBar.Visible),
                new PreviewToolBarButton("Page setup", () => PageSetup()),
                new PreviewToolBarButton("Print", () => Print(true, 1, -1)),
                new PreviewToolBarButton("|<", () => StartPage = 1),
                new PreviewToolBarButton("<", () => StartPage = StartPage - 1),
                new PreviewToolBarButton(">", () => StartPage = StartPage + 1),
                new PreviewToolBarButton(">|", () => StartPage = PageCount),
                new PreviewToolBarButton("Zoom in", () => PreviewPane.ZoomPercent = PreviewPane.ZoomPercent * 5 / 4),
                new PreviewToolBarButton("Zoom out", () => PreviewPane.ZoomPercent = PreviewPane.ZoomPercent * 4 / 5),
                new PreviewToolBarButton("Whole page", () => PreviewPane.ZoomMode = ZoomModeEnum.WholePage),
                new PreviewToolBarButton("Page width", () => PreviewPane.ZoomMode = ZoomModeEnum.PageWidth),
            });
            ToolBar.ButtonClick += (s, e) => { PreviewToolBarButton b = e.Button as PreviewToolBarButton; if (b != null && b.Action != null) b.Action(); };
            NavigationBar.Outline.AfterSelect += (s, e) => { if (e.Node != null && e.Node.Tag is int) StartPage = (int)e.Node.Tag + 1; };
            NavigationBar.ThumbnailsView.SelectedIndexChanged += (s, e) =>
            {
                if (NavigationBar.ThumbnailsView.SelectedIndices.Count > 0) StartPage = NavigationBar.ThumbnailsView.SelectedIndices[0] + 1;
            };
            Controls.Add(PreviewPane);
            Controls.Add(NavigationBar);
            Controls.Add(ToolBar);
            PrinterSettings = new DocumentPrinterSettings();
            PageSettings = new DocumentPageSettings(PrinterSettings);
            Pages = new PreviewPageCollection(this);
            Size = new Size(400, 300);
        }

        public event PageChangedEventHandler PageChanged;

        public PreviewPane PreviewPane { get; private set; }
        public NavigationBar NavigationBar { get; private set; }
        public ToolBar ToolBar { get; private set; }
        public DocumentPageSettings PageSettings { get; set; }
        public DocumentPrinterSettings PrinterSettings { get; set; }
        public PreviewPageCollection Pages { get; private set; }
        public int PageCount { get { return _document == null ? 0 : _document.PageCount; } }

        public C1PrintDocument.C1PrintDocument Document
        {
            get { return _document; }
            set
            {
                if (_document != null) { _document.Changed -= DocumentChanged; _document.PagesRedrawn -= PagesRedrawn; }
                _document = value;
                if (_document != null) { _document.Changed += DocumentChanged; _document.PagesRedrawn += PagesRedrawn; PageSettings = _document.PageSettings; }
                DocumentChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>The first page shown, counting from 1.</summary>
        public int StartPage
        {
            get { return _startPage; }
            set
            {
                int page = Math.Max(1, Math.Min(value, Math.Max(1, PageCount)));
                if (page == _startPage) { PreviewPane.ScrollToPage(page - 1); return; }
                _startPage = page;
                PreviewPane.ScrollToPage(page - 1);
                if (PageChanged != null) PageChanged(this, new PageChangedArgs(page - 1));
            }
        }

        internal void SetStartPageFromScroll(int page)
        {
            if (page == _startPage || page < 1) return;
            _startPage = page;
            if (PageChanged != null) PageChanged(this, new PageChangedArgs(page - 1));
        }

        void PagesRedrawn(object sender, EventArgs e) { PreviewPane.Redraw(); }

        void DocumentChanged(object sender, EventArgs e)
        {
            _startPage = 1;
            PreviewPane.Reset();
            TreeView tree = NavigationBar.Outline;
            tree.Nodes.Clear();
            ListView thumbs = NavigationBar.ThumbnailsView;
            thumbs.Items.Clear();
            if (_document == null) return;
            TreeNode[] last = new TreeNode[10];
            foreach (OutlineEntry entry in _document.Outline)
            {
                TreeNode node = new TreeNode(entry.Text) { Tag = entry.Page };
                int level = Math.Max(1, Math.Min(9, entry.Level));
                TreeNode parent = Enumerable.Range(1, level - 1).Reverse().Select(l => last[l]).FirstOrDefault(n => n != null);
                (parent == null ? tree.Nodes : parent.Nodes).Add(node);
                last[level] = node;
                for (int l = level + 1; l < last.Length; l++) last[l] = null;
            }
            tree.ExpandAll();
            for (int i = 0; i < PageCount; i++) thumbs.Items.Add("Page " + (i + 1));
        }

        /// <summary>The outline entries on the given page.</summary>
        public static ArrayList FetchOutlineEntries(PreviewPage page, int pageIndex)
        {
            return new ArrayList(page.Owner.Document.Outline.Where(e => e.Page == pageIndex).ToArray());
        }

        /// <summary>Shows the page setup dialog for PageSettings (the document's, once one is shown, so
        /// the choice reaches its printing and next layout); True when the user accepted it.</summary>
        public bool PageSetup()
        {
            PageSettings settings = new PageSettings();
            try
            {
                PageSettings.CopyTo(settings);
                using (PageSetupDialog dlg = new PageSetupDialog { PageSettings = settings })
                {
                    if (dlg.ShowDialog(this) != DialogResult.OK) return false;
                    PrinterSettings.PrinterName = ((System.Drawing.Printing.PrinterSettings)PrinterSettings).PrinterName;
                    PageSettings.CopyFrom(dlg.PageSettings);
                    return true;
                }
            }
            catch (InvalidPrinterException) { return false; }
        }

        /// <summary>Prints pages from..to (counting from 1, -1: the last), after a print dialog when asked.</summary>
        public bool Print(bool showDialog, int fromPage, int toPage)
        {
            if (_document == null || PageCount == 0) return false;
            if (showDialog)
            {
                using (PrintDialog dlg = new PrintDialog { PrinterSettings = PrinterSettings, AllowSomePages = true, UseEXDialog = true })
                {
                    PrinterSettings.MinimumPage = 1;
                    PrinterSettings.MaximumPage = PageCount;
                    PrinterSettings.FromPage = Math.Max(1, fromPage);
                    PrinterSettings.ToPage = toPage < 1 ? PageCount : toPage;
                    if (dlg.ShowDialog(this) != DialogResult.OK) return false;
                    PrinterSettings.PrinterName = ((System.Drawing.Printing.PrinterSettings)PrinterSettings).PrinterName;
                    if (PrinterSettings.PrintRange == PrintRange.SomePages) { fromPage = PrinterSettings.FromPage; toPage = PrinterSettings.ToPage; }
                }
            }
            _document.Print(PrinterSettings, _document.PageSettings, fromPage, toPage);
            return true;
        }
    }
}
