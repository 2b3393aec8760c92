// Stand-in for the C1.C1PrintDocument library (not available here): images of controls, and grids
// turned into tables. A control is drawn with its children at their offsets (under Mono
// DrawToBitmap paints no children). Grids: a WinForms DataGrid prints its data source's rows, a
// DataGridView its visible columns and rows; a grid with a print of its own (IPrintableGrid) draws
// itself as that print does.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using C1.C1PrintDocument.ControlPrinters;

[assembly: InternalsVisibleTo("C1.Win.C1FlexGrid")]
[assembly: InternalsVisibleTo("C1.Win.C1TrueDBGrid")]

namespace C1.C1PrintDocument
{
    /// <summary>A grid that renders itself into a document through its own print, in the given width and height (points) a page.</summary>
    internal interface IPrintableGrid
    {
        MeasureInfo Render(C1PrintDocument doc, float width, float height);
    }

    internal static class ControlPrinter
    {
        public static Bitmap Image(Control control)
        {
            Size size = control is Form ? control.ClientSize : control.Size;
            Bitmap bmp = new Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height));
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(control.BackColor.A == 0 ? SystemColors.Control : control.BackColor);
                if (!(control is Form)) DrawOne(g, control, Point.Empty);
                DrawChildren(g, control, Point.Empty);
            }
            return bmp;
        }

        static void DrawOne(Graphics g, Control c, Point at)
        {
            if (c.Width <= 0 || c.Height <= 0) return;
            try
            {
                using (Bitmap b = new Bitmap(c.Width, c.Height))
                {
                    c.DrawToBitmap(b, new Rectangle(0, 0, c.Width, c.Height));
                    g.DrawImage(b, new Rectangle(at, c.Size));
                }
            }
            catch (Exception) { }
        }

        static void DrawChildren(Graphics g, Control parent, Point origin)
        {
            for (int i = parent.Controls.Count - 1; i >= 0; i--)
            {
                Control child = parent.Controls[i];
                if (!child.Visible && parent.Visible) continue;
                Point at = new Point(origin.X + child.Left, origin.Y + child.Top);
                DrawOne(g, child, at);
                Point client = child.Controls.Count == 0 ? Point.Empty : ClientOffset(child);
                DrawChildren(g, child, new Point(at.X + client.X, at.Y + client.Y));
            }
        }

        static Point ClientOffset(Control c)
        {
            if (!c.IsHandleCreated) return Point.Empty;
            Point screen = c.PointToScreen(Point.Empty);
            Point outer = c.Parent == null ? c.Location : c.Parent.PointToScreen(c.Location);
            return new Point(screen.X - outer.X, screen.Y - outer.Y);
        }

        public static IEnumerable<Control> Grids(Control control)
        {
            foreach (Control child in control.Controls)
            {
                if (child is DataGrid || child is DataGridView) yield return child;
                else foreach (Control g in Grids(child)) yield return g;
            }
        }

        public static RenderTable Table(C1PrintDocument doc, object grid, DataGridPrintInfo info, C1DocStyle style)
        {
            List<string> headers = new List<string>();
            List<List<string>> rows = new List<List<string>>();
            if (grid is DataGrid) ReadDataGrid((DataGrid)grid, headers, rows);
            else if (grid is DataGridView) ReadDataGridView((DataGridView)grid, headers, rows);

            RenderTable table = new RenderTable(doc);
            if (style != null)
            {
                table.Style.Font = style.Font;
                table.Style.TextColor = style.TextColor;
            }
            if (headers.Count > 0)
            {
                for (int c = 0; c < headers.Count; c++) ((RenderText)table.Header.Cell(0, c).RenderText).Text = headers[c];
                table.Header.StyleTableCell.BackColor = Color.Gainsboro;
                table.Header.StyleTableCell.Font = new Font(table.Style.Font, FontStyle.Bold);
            }
            for (int r = 0; r < rows.Count; r++)
                for (int c = 0; c < rows[r].Count; c++) table.Body.Cell(r, c).RenderText.Text = rows[r][c];
            if (info != null)
            {
                table.Header.Reprint = info.RepeatColumnHeaders;
                if (info.PageBreak == DataGridPrintInfo.PageBreaksEnum.SplitRow)
                    foreach (TableRow row in table.Body.Rows) row.CanSplit = true;
                if (info.VarRowHeight == DataGridPrintInfo.RowHeightEnum.FixedHeight) table.StyleTableCell.WordWrap = false;
                if (info.VarRowHeight == DataGridPrintInfo.RowHeightEnum.RestrictedHeight && info.MaxRowHeight > 0)
                    table.MaxRowHeightPt = (float)new Unit(info.MaxRowHeight, doc.DefaultUnit).ToPoints(0);
            }
            return table;
        }

        static string Text(object value)
        {
            return value == null || value is DBNull ? "" : Convert.ToString(value);
        }

        static void ReadDataGrid(DataGrid grid, List<string> headers, List<List<string>> rows)
        {
            if (grid.DataSource == null) return;
            BindingContext context = grid.BindingContext ?? new BindingContext();
            CurrencyManager cm = context[grid.DataSource, grid.DataMember ?? ""] as CurrencyManager;
            if (cm == null) return;
            PropertyDescriptorCollection props = cm.GetItemProperties();
            string listName = cm.List is ITypedList ? ((ITypedList)cm.List).GetListName(null) : "";
            DataGridTableStyle ts = grid.TableStyles.Cast<DataGridTableStyle>().FirstOrDefault(t => t.MappingName == listName);
            List<PropertyDescriptor> columns = new List<PropertyDescriptor>();
            if (ts != null && ts.GridColumnStyles.Count > 0)
                foreach (DataGridColumnStyle cs in ts.GridColumnStyles)
                {
                    PropertyDescriptor p = props.Find(cs.MappingName, true);
                    if (p == null) continue;
                    columns.Add(p);
                    headers.Add(cs.HeaderText);
                }
            else
                foreach (PropertyDescriptor p in props)
                {
                    if (typeof(IList).IsAssignableFrom(p.PropertyType) || typeof(IListSource).IsAssignableFrom(p.PropertyType)) continue;
                    columns.Add(p);
                    headers.Add(p.DisplayName);
                }
            foreach (object item in cm.List)
                rows.Add(columns.Select(p => Text(p.GetValue(item))).ToList());
        }

        static void ReadDataGridView(DataGridView grid, List<string> headers, List<List<string>> rows)
        {
            List<DataGridViewColumn> columns = grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).ToList();
            headers.AddRange(columns.Select(c => c.HeaderText));
            foreach (DataGridViewRow row in grid.Rows)
            {
                if (row.IsNewRow) continue;
                rows.Add(columns.Select(c => Text(row.Cells[c.Index].FormattedValue)).ToList());
            }
        }
    }
}
