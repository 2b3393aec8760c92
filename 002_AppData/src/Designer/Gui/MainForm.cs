using System;
using System.Collections;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;
using App.Data.SchemaObjects;

namespace App.Data.Designer.Gui
{
	/// <summary>
	/// The main window of the schema designer: holds the schema being edited. The pages and
	/// dialogs it opens reach the window that is open through its static members.
	/// </summary>
	public class MainForm : Form
	{
		private static MainForm current;
		private static TreeView toolbox = new TreeView();
		private static SchemaDiagramCtrl schemaDiagram = new SchemaDiagramCtrl();
		private Schema schema;
		private MainFormActions actions;

		public MainForm(Schema schema)
		{
			this.schema = schema;
			actions = new MainFormActions(this);
			current = this;
			Text = Consts.DesignerTitle;
		}

		/// <summary>The schema of the main window that is open.</summary>
		internal static Schema CurrentSchema
		{
			get { return current == null ? null : current.schema; }
		}

		/// <summary>The toolbox of schema objects; its image list gives the icons of the trees.</summary>
		internal static TreeView Toolbox
		{
			get { return toolbox; }
		}

		/// <summary>The diagram of the schema's tables and relations.</summary>
		internal static SchemaDiagramCtrl SchemaDiagram
		{
			get { return schemaDiagram; }
		}

		internal Schema Schema
		{
			get { return schema; }
		}

		internal MainFormActions Actions
		{
			get { return actions; }
		}
	}

	/// <summary>
	/// The edits that the designer pages ask the main window to make.
	/// </summary>
	internal class MainFormActions
	{
		private MainForm form;

		internal MainFormActions(MainForm form)
		{
			this.form = form;
		}

		/// <summary>Marks the schema modified (or not).</summary>
		internal void SetModified(bool modified)
		{
			form.Schema.Modified = modified;
		}

		/// <summary>
		/// Checks that the object's new name is not empty and that no other object of the list
		/// has it (compared without regard to case). If it is taken, the user is told, the old
		/// name is put back and the result is false.
		/// </summary>
		internal bool ValidateName(object obj, IList list, object oldValue)
		{
			PropertyInfo nameProperty = obj.GetType().GetProperty("Name");
			string name = (string)nameProperty.GetValue(obj, null);
			bool valid = name != null && name.Length != 0;
			foreach (object item in list)
			{
				if (!valid)
					break;
				if (item != obj && string.Compare((string)nameProperty.GetValue(item, null), name, true, CultureInfo.InvariantCulture) == 0)
					valid = false;
			}
			if (!valid)
			{
				MessageBox.Show(form, string.Format(CultureInfo.CurrentUICulture, C1.Util.Localization.T.Translate("The name '{0}' is not valid or is already used."), name),
					Consts.DesignerTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				nameProperty.SetValue(obj, oldValue, null);
			}
			return valid;
		}
	}

	/// <summary>
	/// The diagram of the schema's tables and the relations between them.
	/// </summary>
	internal class SchemaDiagramCtrl : UserControl
	{
		/// <summary>Adds the relation to the schema and shows it.</summary>
		internal void AddRelation(Relation relation)
		{
			throw new NotImplementedException();
		}
	}
}
