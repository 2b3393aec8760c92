// Stand-in for the outside grid library C1.Win.C1TrueDBGrid, which cannot be had here:
// the grid's print settings, and PrintPreview(), which renders the grid through the print
// stand-ins (C1.C1PrintDocument) and shows the document in a C1PrintPreview.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using C1.C1PrintDocument;

namespace C1.Win.C1TrueDBGrid
{
    /// <summary>How the grid is printed.</summary>
    public class PrintInfo
    {
        /// <summary>What happens to columns that do not fit the page width.</summary>
        public enum PageBreaksEnum
        {
            /// <summary>They are left out.</summary>
            ClipAtPage = 0,
            /// <summary>The grid is shrunk to the page width.</summary>
            FitIntoArea = 1,
            /// <summary>Each split starts on a new page; a split wider than the page is clipped.</summary>
            OnSplit = 2,
            /// <summary>They continue on the following pages, breaking between columns.</summary>
            OnColumn = 3
        }

        /// <summary>What fills the page width that the columns leave empty.</summary>
        public enum FillEmptyEnum { None = 0, ExtendAll = 1, ExtendLast = 2 }

        /// <summary>The height of the printed rows.</summary>
        public enum RowHeightEnum
        {
            /// <summary>As in the grid.</summary>
            FixedHeight = 0,
            /// <summary>As high as the row's text needs.</summary>
            VariableHeight = 1,
            /// <summary>As high as the row's text needs, up to MaxRowHeight.</summary>
            RestrictedHeight = 2
        }

        /// <summary>Whether cell text wraps on the page.</summary>
        public enum WrapTextEnum { GridSetting = 0, Wrap = 1, NoWrap = 2 }

        private readonly DataGridView grid;

        internal PrintInfo(DataGridView grid)
        {
            this.grid = grid;
            PageHeader = "";
            PageFooter = "";
            PageHeaderStyle = new Style();
            MaxRowHeight = 100;
        }

        /// <summary>Text of each page's header; \p is the page number and \P the page count.</summary>
        public string PageHeader { get; set; }
        /// <summary>Text of each page's footer, with the same codes as PageHeader.</summary>
        public string PageFooter { get; set; }
        public Style PageHeaderStyle { get; set; }
        /// <summary>Height of the page header in points.</summary>
        public int PageHeaderHeight { get; set; }
        /// <summary>Height of the page footer in points.</summary>
        public int PageFooterHeight { get; set; }
        public bool RepeatGridHeader { get; set; }
        public bool RepeatColumnHeaders { get; set; }
        public bool RepeatColumnFooters { get; set; }
        public bool RepeatSplitHeaders { get; set; }
        public bool UseGridColors { get; set; }
        public bool ShowOptionsDialog { get; set; }
        public bool ShowProgressForm { get; set; }
        public PageBreaksEnum PageBreak { get; set; }
        public FillEmptyEnum FillAreaWidth { get; set; }
        public RowHeightEnum VarRowHeight { get; set; }
        public WrapTextEnum WrapText { get; set; }
        /// <summary>The largest height of a printed row in points, with RowHeightEnum.RestrictedHeight.</summary>
        public int MaxRowHeight { get; set; }

        /// <summary>Renders the grid into a document and shows it in a preview window.</summary>
        public void PrintPreview()
        {
            using (Form form = new Form())
            {
                C1.Win.C1PrintPreview.C1PrintPreview preview = new C1.Win.C1PrintPreview.C1PrintPreview();
                preview.Dock = DockStyle.Fill;
                preview.Document = MakeDocument();
                form.Controls.Add(preview);
                form.Text = "Print preview";
                form.Size = new Size(800, 600);
                form.ShowDialog();
                preview.Document = null;
            }
        }

        /// <summary>The grid's visible columns and rows as tables, one per run of columns, with the page header and footer.</summary>
        private C1PrintDocument.C1PrintDocument MakeDocument()
        {
            C1PrintDocument.C1PrintDocument doc = new C1PrintDocument.C1PrintDocument();
            doc.DefaultUnit = UnitTypeEnum.Points;
            Band(doc.PageHeader, PageHeader, PageHeaderHeight, PageHeaderStyle);
            Band(doc.PageFooter, PageFooter, PageFooterHeight, null);
            doc.StartDoc();
            Render(doc, doc.BodyAreaSize.Width);
            doc.EndDoc();
            return doc;
        }

        /// <summary>The grid's tables at the given width (points), each run of columns from a new page.</summary>
        internal MeasureInfo Render(C1PrintDocument.C1PrintDocument doc, float bodyW)
        {
            float used = 0;
            List<List<DataGridViewColumn>> runs = new List<List<DataGridViewColumn>> { new List<DataGridViewColumn>() };
            foreach (DataGridViewColumn column in grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex))
            {
                if (Clipped && used >= bodyW) break;
                if (PageBreak == PageBreaksEnum.OnColumn && used + Points(column.Width) > bodyW && runs[runs.Count - 1].Count > 0)
                {
                    runs.Add(new List<DataGridViewColumn>());
                    used = 0;
                }
                runs[runs.Count - 1].Add(column);
                used += Points(column.Width);
            }
            MeasureInfo info = null;
            for (int i = 0; i < runs.Count; i++)
            {
                if (i > 0) doc.NewPage();
                info = doc.RenderBlock(Table(doc, runs[i], bodyW));
            }
            return info;
        }

        /// <summary>Whether a column that crosses the page edge is cut there.</summary>
        private bool Clipped { get { return PageBreak == PageBreaksEnum.ClipAtPage || PageBreak == PageBreaksEnum.OnSplit; } }

        private static float Points(int pixels) { return pixels * 72f / 96f; }

        private static void Band(DocumentElementWithRO band, string text, int height, Style style)
        {
            if (string.IsNullOrEmpty(text)) return;
            band.RenderText.Text = text.Replace("\\p", "[@@PageNo@@]").Replace("\\P", "[@@PageCount@@]");
            band.RenderText.Style.TextAlignHorz = AlignHorzEnum.Center;
            if (style != null && style.Font != null) band.RenderText.Style.Font = style.Font;
            band.Height = height > 0 ? height : 24;
        }

        /// <summary>The longest start of the text that fits the cell: a printed cell shows only what fits.</summary>
        private static string Fit(Graphics g, string text, Font font, float width, float height, bool wrap)
        {
            height = Math.Max(height, g.MeasureString("X", font).Height);
            Func<int, bool> fits = n =>
            {
                SizeF size = g.MeasureString(text.Substring(0, n), font, wrap ? (int)Math.Max(1, width) : int.MaxValue);
                return size.Width <= width && size.Height <= height;
            };
            if (fits(text.Length)) return text;
            int low = 0, high = text.Length;
            while (low < high)
            {
                int middle = (low + high + 1) / 2;
                if (fits(middle)) low = middle; else high = middle - 1;
            }
            return text.Substring(0, low);
        }

        private RenderTable Table(C1PrintDocument.C1PrintDocument doc, List<DataGridViewColumn> columns, float bodyW)
        {
            RenderTable table = new RenderTable(doc);
            table.Style.Font = grid.Font;
            bool wrap = WrapText == WrapTextEnum.Wrap
                || WrapText == WrapTextEnum.GridSetting && grid.DefaultCellStyle.WrapMode == DataGridViewTriState.True;
            table.StyleTableCell.WordWrap = wrap;
            float[] widths = columns.Select(c => Points(c.Width)).ToArray();
            float sum = widths.Sum();
            table.Columns.AddSome(widths.Length);
            for (int c = 0; c < widths.Length; c++)
            {
                bool last = c == widths.Length - 1;
                if (sum > bodyW && Clipped) { if (last) widths[c] -= sum - bodyW; }
                else if (sum > bodyW || FillAreaWidth == FillEmptyEnum.ExtendAll) widths[c] *= bodyW / sum;
                else if (FillAreaWidth == FillEmptyEnum.ExtendLast && last) widths[c] += bodyW - sum;
                table.Columns[c].Width = doc.FromPoints(widths[c]);
            }
            Color headerBack = grid.ColumnHeadersDefaultCellStyle.BackColor;
            table.Header.StyleTableCell.BackColor = table.Footer.StyleTableCell.BackColor = UseGridColors && !headerBack.IsEmpty ? headerBack : Color.Gainsboro;
            table.Header.StyleTableCell.Font = table.Footer.StyleTableCell.Font = new Font(grid.Font, FontStyle.Bold);
            // The grid header (its caption: the records' table name), the split header (its first and last
            // column) and the column headers, each repeated on later pages as set; the column footers (the
            // stand-in's columns show their heading there too) close the last page, or each page when repeated.
            System.Data.DataView records = ((C1TrueDBGrid)grid).Records();
            table.Header.Cell(0, 0).RenderText.Text = records == null ? "" : records.Table.TableName;
            if (columns.Count > 0)
                table.Header.Cell(1, 0).RenderText.Text = columns[0].HeaderText + (columns.Count > 1 ? " \u2013 " + columns.Last().HeaderText : "");
            table.Header.Cell(0, 0).SpanColumns = table.Header.Cell(1, 0).SpanColumns = Math.Max(1, columns.Count);
            table.Header.Rows[0].Once = !RepeatGridHeader;
            table.Header.Rows[1].Once = !RepeatSplitHeaders;
            table.Footer.Reprint = RepeatColumnFooters;
            using (Bitmap bitmap = new Bitmap(1, 1))
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                g.PageUnit = GraphicsUnit.Point;
                for (int c = 0; c < columns.Count; c++)
                    table.Header.Cell(2, c).RenderText.Text = table.Footer.Cell(0, c).RenderText.Text =
                        Fit(g, columns[c].HeaderText, table.Header.StyleTableCell.Font, widths[c] - 4, float.MaxValue, wrap);
                if (columns.Count > 0) table.Header.Rows[2].Once = !RepeatColumnHeaders;
                int r = 0;
                foreach (DataGridViewRow row in grid.Rows)
                {
                    if (row.IsNewRow) continue;
                    Font font = row.DefaultCellStyle.Font ?? grid.Font;
                    float textH = 0, maxH = VarRowHeight == RowHeightEnum.FixedHeight ? Points(row.Height)
                        : VarRowHeight == RowHeightEnum.RestrictedHeight && MaxRowHeight > 0 ? MaxRowHeight : float.MaxValue;
                    // a group's heading spans the row, as on screen
                    bool heading = row.Tag is string && columns.Count > 0;
                    for (int c = 0; c < (heading ? 1 : columns.Count); c++)
                    {
                        string text = heading ? (string)row.Tag : Convert.ToString(row.Cells[columns[c].Index].FormattedValue);
                        float width = heading ? widths.Sum() : widths[c];
                        textH = Math.Max(textH, g.MeasureString(text, font, wrap ? (int)width : int.MaxValue).Height + 4);
                        table.Body.Cell(r, c).RenderText.Text = Fit(g, text, font, width - 4, maxH - 4, wrap);
                    }
                    if (heading) table.Body.Cell(r, 0).SpanColumns = columns.Count;
                    TableRow printed = table.Body.Rows[r++];
                    if (VarRowHeight == RowHeightEnum.FixedHeight) printed.Height = doc.FromPoints(Points(row.Height));
                    else if (VarRowHeight == RowHeightEnum.RestrictedHeight && MaxRowHeight > 0 && textH > MaxRowHeight) printed.Height = doc.FromPoints(MaxRowHeight);
                    if (UseGridColors && !row.DefaultCellStyle.BackColor.IsEmpty) printed.StyleTableCell.BackColor = row.DefaultCellStyle.BackColor;
                    if (row.DefaultCellStyle.Font != null) printed.StyleTableCell.Font = row.DefaultCellStyle.Font;
                }
            }
            return table;
        }
    }
}
