// Stand-in for the outside grid library C1.Win.C1TrueDBGrid, which cannot be had here.
// It holds only the members that 011_PrintTrueDBGridDemo calls: a DataGridView that shows its
// DataSource in the chosen DataView and prints through the print stand-ins (PrintInfo.cs).
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1TrueDBGrid
{
    /// <summary>How the grid lays out its records.</summary>
    public enum DataViewEnum
    {
        /// <summary>One row per record, one column per field.</summary>
        Normal = 0,
        /// <summary>One row per field, one column per record.</summary>
        Inverted = 1,
        /// <summary>Each record as a card of field/value lines.</summary>
        Form = 2,
        /// <summary>Normal, with a grouping area: a column header dragged onto it groups the records by that column.</summary>
        GroupBy = 3,
        /// <summary>All columns fit the grid's width and each record wraps onto several lines.</summary>
        MultipleLines = 4
    }

    /// <summary>Font and back colour of a part of the grid or of the printed page.</summary>
    public class Style
    {
        private Font font;
        private Color backColor = Color.Empty;

        internal event EventHandler Changed;

        public Font Font
        {
            get { return font; }
            set { font = value; if (Changed != null) Changed(this, EventArgs.Empty); }
        }

        public Color BackColor
        {
            get { return backColor; }
            set { backColor = value; if (Changed != null) Changed(this, EventArgs.Empty); }
        }
    }

    /// <summary>A split: a view of the grid's columns with its own heading and record-selector styles.</summary>
    public class Split
    {
        private readonly Style headingStyle = new Style();
        private readonly Style recordSelectorStyle = new Style();

        internal Split(DataGridView grid)
        {
            headingStyle.Changed += delegate { Apply(grid, grid.ColumnHeadersDefaultCellStyle, headingStyle); };
            recordSelectorStyle.Changed += delegate { Apply(grid, grid.RowHeadersDefaultCellStyle, recordSelectorStyle); };
        }

        public Style HeadingStyle { get { return headingStyle; } }

        public Style RecordSelectorStyle { get { return recordSelectorStyle; } }

        private static void Apply(DataGridView grid, DataGridViewCellStyle cells, Style style)
        {
            // header colours show only without the visual styles
            grid.EnableHeadersVisualStyles = false;
            cells.BackColor = style.BackColor;
            if (style.Font != null) cells.Font = style.Font;
        }
    }

    /// <summary>The grid's splits; the grid has one.</summary>
    public class SplitCollection
    {
        private readonly List<Split> splits = new List<Split>();

        internal SplitCollection(DataGridView grid)
        {
            splits.Add(new Split(grid));
        }

        public Split this[int index] { get { return splits[index]; } }
    }

    /// <summary>A data-bound grid that shows the records of its DataSource in one of several views.</summary>
    public class C1TrueDBGrid : DataGridView, C1.C1PrintDocument.IPrintableGrid
    {
        private object dataSource;
        private DataViewEnum dataView = DataViewEnum.Normal;
        private bool allowColSelect = true;
        private string groupColumn;
        private int dragColumn = -1;
        private readonly Label groupArea = new Label();
        private readonly int headersHeight;
        private readonly SplitCollection splits;
        private readonly PrintInfo printInfo;

        public C1TrueDBGrid()
        {
            ReadOnly = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            splits = new SplitCollection(this);
            printInfo = new PrintInfo(this);
            headersHeight = ColumnHeadersHeight;
            groupArea.Height = 24;
            groupArea.BackColor = SystemColors.ControlDark;
            groupArea.ForeColor = SystemColors.ControlLightLight;
            groupArea.TextAlign = ContentAlignment.MiddleLeft;
            groupArea.Visible = false;
            groupArea.Click += delegate { groupColumn = null; Rebuild(); };
            Controls.Add(groupArea);
        }

        /// <summary>The records: a DataTable or a DataView.</summary>
        public new object DataSource
        {
            get { return dataSource; }
            set { dataSource = value; groupColumn = null; Rebuild(); }
        }

        public DataViewEnum DataView
        {
            get { return dataView; }
            set { dataView = value; Rebuild(); }
        }

        /// <summary>Whether the record selectors (the row headers) show.</summary>
        public bool RecordSelectors
        {
            get { return RowHeadersVisible; }
            set { RowHeadersVisible = value; }
        }

        /// <summary>Whether a click on a column header selects the column.</summary>
        public bool AllowColSelect
        {
            get { return allowColSelect; }
            set { allowColSelect = value; }
        }

        public SplitCollection Splits { get { return splits; } }

        public PrintInfo PrintInfo { get { return printInfo; } }

        /// <summary>Drawn into a document as its PrintInfo prints it, at the given width.</summary>
        C1.C1PrintDocument.MeasureInfo C1.C1PrintDocument.IPrintableGrid.Render(C1.C1PrintDocument.C1PrintDocument doc, float width, float height)
        {
            return printInfo.Render(doc, width);
        }

        internal DataView Records()
        {
            DataTable table = dataSource as DataTable;
            return table != null ? table.DefaultView : dataSource as DataView;
        }

        /// <summary>Fills the grid's rows and columns from the records in the current view.</summary>
        private void Rebuild()
        {
            Rows.Clear();
            Columns.Clear();
            bool grouping = dataView == DataViewEnum.GroupBy;
            groupArea.Visible = grouping;
            groupArea.Text = groupColumn == null
                ? "Drag a column header here to group by that column."
                : "Grouped by " + groupColumn + " (click here to ungroup)";
            // the grouping area lies over the upper part of the column headers
            groupArea.Width = ClientSize.Width;
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            ColumnHeadersHeight = headersHeight + (grouping ? groupArea.Height : 0);
            DefaultCellStyle.WrapMode = dataView == DataViewEnum.MultipleLines ? DataGridViewTriState.True : DataGridViewTriState.False;
            DataView records = Records();
            if (records == null) return;
            DataColumnCollection fields = records.Table.Columns;

            if (dataView == DataViewEnum.Inverted)
            {
                AddColumn("");
                for (int r = 0; r < records.Count; r++) AddColumn((r + 1).ToString());
                foreach (DataColumn field in fields)
                {
                    object[] values = new object[records.Count + 1];
                    values[0] = field.ColumnName;
                    for (int r = 0; r < records.Count; r++) values[r + 1] = records[r][field.Ordinal];
                    Rows.Add(values);
                }
                Columns[0].DefaultCellStyle.Font = new Font(Font, FontStyle.Bold);
                Columns[0].Frozen = true;
                return;
            }
            if (dataView == DataViewEnum.Form)
            {
                AddColumn("Field");
                AddColumn("Value");
                Columns[0].DefaultCellStyle.Font = new Font(Font, FontStyle.Bold);
                Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                for (int r = 0; r < records.Count; r++)
                {
                    if (r > 0) Rows[Rows.Add()].Height = 8;
                    foreach (DataColumn field in fields)
                        Rows.Add(field.ColumnName, records[r][field.Ordinal]);
                }
                return;
            }

            foreach (DataColumn field in fields) AddColumn(field.ColumnName);
            if (grouping && groupColumn != null)
            {
                DataView sorted = new DataView(records.Table, records.RowFilter, "[" + groupColumn + "]", records.RowStateFilter);
                int ordinal = fields[groupColumn].Ordinal;
                for (int r = 0; r < sorted.Count; r++)
                {
                    object key = sorted[r][ordinal];
                    if (r == 0 || !Equals(key, sorted[r - 1][ordinal]))
                    {
                        int count = 0;
                        while (r + count < sorted.Count && Equals(key, sorted[r + count][ordinal])) count++;
                        DataGridViewRow header = Rows[Rows.Add(key + " (" + count + ")")];
                        header.Tag = groupColumn + ": " + header.Cells[0].Value;
                        header.DefaultCellStyle.BackColor = SystemColors.ControlLight;
                        header.DefaultCellStyle.Font = new Font(Font, FontStyle.Bold);
                    }
                    Rows.Add(sorted[r].Row.ItemArray);
                }
                return;
            }
            for (int r = 0; r < records.Count; r++) Rows.Add(records[r].Row.ItemArray);
            FitColumns();
        }

        /// <summary>In the MultipleLines view the columns share the grid's width and the rows grow to their wrapped text.</summary>
        private void FitColumns()
        {
            if (dataView != DataViewEnum.MultipleLines || Columns.Count == 0) return;
            int room = ClientSize.Width - (RowHeadersVisible ? RowHeadersWidth : 0) - SystemInformation.VerticalScrollBarWidth - 2;
            foreach (DataGridViewColumn column in Columns) column.Width = Math.Max(column.MinimumWidth, room / Columns.Count);
            foreach (DataGridViewRow row in Rows)
            {
                int height = RowTemplate.Height;
                foreach (DataGridViewCell cell in row.Cells)
                    height = Math.Max(height, TextRenderer.MeasureText(Convert.ToString(cell.FormattedValue), Font,
                        new Size(cell.OwningColumn.Width - 4, 0), TextFormatFlags.WordBreak).Height + 6);
                row.Height = height;
            }
        }

        private void AddColumn(string name)
        {
            int index = Columns.Add(name, name);
            Columns[index].SortMode = DataGridViewColumnSortMode.NotSortable;
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            groupArea.Width = ClientSize.Width;
            FitColumns();
        }

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            base.OnCellPainting(e);
            bool header = e.RowIndex == -1 && e.ColumnIndex >= 0 && groupArea.Visible;
            bool wrapped = e.RowIndex >= 0 && e.ColumnIndex >= 0 && dataView == DataViewEnum.MultipleLines;
            if (!header && !wrapped) return;
            // a header's text goes below the grouping area; a cell of the MultipleLines view breaks its text into lines
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All & ~DataGridViewPaintParts.ContentForeground);
            Rectangle text = header
                ? Rectangle.FromLTRB(e.CellBounds.Left + 2, e.CellBounds.Top + groupArea.Height, e.CellBounds.Right, e.CellBounds.Bottom)
                : Rectangle.Inflate(e.CellBounds, -2, -2);
            bool selected = (e.State & DataGridViewElementStates.Selected) != 0;
            TextRenderer.DrawText(e.Graphics, Convert.ToString(e.FormattedValue), e.CellStyle.Font, text,
                selected ? e.CellStyle.SelectionForeColor : e.CellStyle.ForeColor, header ? TextFormatFlags.VerticalCenter : TextFormatFlags.WordBreak);
            e.Handled = true;
        }

        protected override void OnRowPostPaint(DataGridViewRowPostPaintEventArgs e)
        {
            base.OnRowPostPaint(e);
            DataGridViewRow row = Rows[e.RowIndex];
            if (!(row.Tag is string) || Columns.Count == 0) return;
            // a group's heading spans the row
            Rectangle bounds = GetCellDisplayRectangle(0, e.RowIndex, false);
            bounds = Rectangle.FromLTRB(bounds.Left, bounds.Top, e.RowBounds.Right - 1, bounds.Bottom - 1);
            using (Brush back = new SolidBrush(row.DefaultCellStyle.BackColor)) e.Graphics.FillRectangle(back, bounds);
            TextRenderer.DrawText(e.Graphics, (string)row.Tag, row.DefaultCellStyle.Font, bounds, ForeColor, TextFormatFlags.VerticalCenter);
        }

        protected override void OnColumnHeaderMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnColumnHeaderMouseClick(e);
            if (!allowColSelect || e.ColumnIndex < 0 || dataView != DataViewEnum.Normal && dataView != DataViewEnum.MultipleLines) return;
            ClearSelection();
            foreach (DataGridViewRow row in Rows) row.Cells[e.ColumnIndex].Selected = true;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            HitTestInfo hit = HitTest(e.X, e.Y);
            dragColumn = dataView == DataViewEnum.GroupBy && hit.Type == DataGridViewHitTestType.ColumnHeader ? hit.ColumnIndex : -1;
            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (dragColumn >= 0 && dragColumn < Columns.Count && groupArea.Visible && e.Y < groupArea.Bottom)
            {
                groupColumn = Columns[dragColumn].Name;
                Rebuild();
            }
            dragColumn = -1;
        }
    }
}
