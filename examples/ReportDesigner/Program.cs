// Example: the report design control filling a form, with a report built in code and a
// PropertyGrid showing the selected fields.
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Report;
using C1.Win.C1ReportDesigner;

namespace ReportDesignerExample
{
	static class Program
	{
		/// <summary>
		/// Windows Forms needs a single-threaded apartment for the clipboard, drag and drop and the
		/// common dialogs.
		/// </summary>
		[STAThread]
		static void Main()
		{
			// This must run before any control is created, so it comes ahead of building MainForm.
			Application.EnableVisualStyles();
			Application.Run(new MainForm());
		}
	}

	class MainForm : Form
	{
		C1ReportDesigner _designer = new C1ReportDesigner();
		PropertyGrid _properties = new PropertyGrid();

		public MainForm()
		{
			Text = "Report designer";
			ClientSize = new Size(900, 600);
			_properties.Dock = DockStyle.Right;
			_properties.Width = 260;
			_designer.Dock = DockStyle.Fill;
			// Docking is laid out from the last-added control back to the first, so the
			// right-docked grid takes its 260 pixels before the Fill-docked designer takes what is
			// left (900 - 260 = 640).
			Controls.Add(_designer);
			Controls.Add(_properties);

			_designer.Report = BuildReport();
			// The grid edits every selected field at once and shows the properties they share.
			_designer.SelectionChanged += delegate { _properties.SelectedObjects = _designer.SelectedFields; };
			_designer.ValuesChanged += delegate { _properties.Refresh(); };
			// Repaints the designer so that a field edited in the grid shows its new value.
			_properties.PropertyValueChanged += delegate { _designer.Invalidate(); };
		}

		// header, page header, a group, detail with four fields, footers (sizes in twips)
		static C1Report BuildReport()
		{
			C1Report rpt = new C1Report();
			// There are 1440 twips to an inch, so the report is 6 inches wide.
			rpt.Layout.Width = 8640;
			rpt.Groups.Add("Category", "CategoryName");
			SectionCollection s = rpt.Sections;
			s[SectionTypeEnum.Header].Height = 720;
			s[SectionTypeEnum.PageHeader].Height = 400;
			s[5].Height = 400;
			s[SectionTypeEnum.Detail].Height = 360;
			s[6].Height = 300;
			s[SectionTypeEnum.PageFooter].Height = 400;
			s[SectionTypeEnum.Footer].Height = 400;

			// The arguments after the text are left, top, width and height in twips, so the title
			// is 5760 twips (4 inches) wide.
			Field title = s[SectionTypeEnum.Header].Fields.Add("Title", "Products by Category", 0, 100, 5760, 500);
			title.Font = new Font("Arial", 16, FontStyle.Bold);
			s[SectionTypeEnum.PageHeader].Fields.Add("PageTitle", "Product list", 0, 60, 2880, 300);
			// Text that begins with = is an expression evaluated for each record; any other text
			// is printed as it stands.
			s[5].Fields.Add("CategoryName", "=CategoryName", 0, 60, 4320, 300);
			s[SectionTypeEnum.Detail].Fields.Add("ProductName", "=ProductName", 0, 40, 2880, 280);
			// The detail fields sit side by side, each left edge being the previous left plus its
			// width (0 + 2880 = 2880, 2880 + 2160 = 5040, 5040 + 1440 = 6480), and the last one
			// ends at 7920, inside the 8640 report width.
			s[SectionTypeEnum.Detail].Fields.Add("QuantityPerUnit", "=QuantityPerUnit", 2880, 40, 2160, 280);
			s[SectionTypeEnum.Detail].Fields.Add("UnitPrice", "=UnitPrice", 5040, 40, 1440, 280);
			s[SectionTypeEnum.Detail].Fields.Add("UnitsInStock", "=UnitsInStock", 6480, 40, 1440, 280);
			s[6].Fields.Add("CategoryCount", "=Count(*)", 0, 20, 2880, 260);
			// The expression joins the literal text Page to the current page number.
			s[SectionTypeEnum.PageFooter].Fields.Add("PageNumber", "=\"Page \" & Page", 5760, 60, 2880, 280);
			s[SectionTypeEnum.Footer].Fields.Add("End", "End of report", 0, 60, 2880, 280);
			return rpt;
		}
	}
}
