using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace App.Data.Design
{
	/// <summary>Edits the select command text of an SQL-based table in a window with a text box.</summary>
	internal class SelectSqlEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			IWindowsFormsEditorService service = provider == null ? null
				: (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
			if (service == null)
				return value;
			using (Form form = new Form())
			{
				TextBox text = new TextBox();
				text.Multiline = true;
				text.ScrollBars = ScrollBars.Both;
				text.AcceptsReturn = true;
				text.Font = new Font(FontFamily.GenericMonospace, 9);
				text.Text = (string)value;
				text.Dock = DockStyle.Fill;
				Button ok = new Button(), cancel = new Button();
				ok.Text = "OK";
				ok.DialogResult = DialogResult.OK;
				cancel.Text = "Cancel";
				cancel.DialogResult = DialogResult.Cancel;
				FlowLayoutPanel buttons = new FlowLayoutPanel();
				buttons.FlowDirection = FlowDirection.RightToLeft;
				buttons.Dock = DockStyle.Bottom;
				buttons.Height = 32;
				buttons.Controls.AddRange(new Control[] { cancel, ok });
				form.Controls.AddRange(new Control[] { text, buttons });
				form.Text = context != null && context.PropertyDescriptor != null ? context.PropertyDescriptor.DisplayName : "SQL";
				form.ClientSize = new Size(480, 300);
				form.CancelButton = cancel;
				return service.ShowDialog(form) == DialogResult.OK ? text.Text : value;
			}
		}
	}
}
