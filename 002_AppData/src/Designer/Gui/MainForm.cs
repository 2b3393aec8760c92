using System;
using System.Collections;
using System.Globalization;
using System.Drawing;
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
		private ToolStrip toolStrip = new ToolStrip();
		private DataSetDefDesignerCtrl dataSetDefDesigner = new DataSetDefDesignerCtrl();
		private PropertyGrid objectProperties = new PropertyGrid();

		static MainForm()
		{
			ImageList images = new ImageList();
			images.ColorDepth = ColorDepth.Depth32Bit;
			for (int i = 0; i <= Consts.ValidationCode12; i++)
				images.Images.Add(MakeIcon(i));
			toolbox.ImageList = images;
		}

		/// <summary>
		/// Shows the schema: the toolbox tree of its connections, tables with their fields,
		/// relations and data set definitions on the left, the selected (at first the first) data
		/// set definition in a DataSetDefDesignerCtrl, the properties of the other object selected
		/// in the tree on the right, and the commands that import absent database objects and
		/// verify the schema.
		/// </summary>
		public MainForm(Schema schema)
		{
			this.schema = schema;
			actions = new MainFormActions(this);
			current = this;
			Text = Consts.DesignerTitle;
			ClientSize = new Size(1000, 640);

			toolStrip.Items.Add(new ToolStripButton(C1.Util.Localization.T.Translate("Import absent objects..."), null, delegate { ImportAbsentObjects(); }));
			toolStrip.Items[0].ToolTipText = Consts.ImportObjectsTooltip;
			toolStrip.Items.Add(new ToolStripButton(C1.Util.Localization.T.Translate("Verify"), null, delegate { VerifySchema(); }));
			toolStrip.Items[1].ToolTipText = Consts.VerifySchemaTooltip;
			toolbox.Dock = DockStyle.Left;
			toolbox.Width = 240;
			toolbox.HideSelection = false;
			toolbox.AfterSelect -= Toolbox_AfterSelect;
			toolbox.AfterSelect += Toolbox_AfterSelect;
			dataSetDefDesigner.Dock = DockStyle.Fill;
			objectProperties.Dock = DockStyle.Right;
			objectProperties.Width = 280;
			objectProperties.PropertyValueChanged += delegate(object sender, PropertyValueChangedEventArgs e)
			{
				actions.SetModified(true);
				if (e.ChangedItem.PropertyDescriptor.Name == "Name")
					toolbox.SelectedNode.Text = Consts.GetObjectName(objectProperties.SelectedObject);
			};
			Controls.AddRange(new Control[] { dataSetDefDesigner, objectProperties, toolbox, toolStrip });

			RefreshToolbox();
			if (schema.DataSetDefs.Count > 0)
				dataSetDefDesigner.SchemaObject = schema.DataSetDefs[0];
		}

		/// <summary>The shared toolbox outlives the window: it is taken off before the window's controls are disposed.</summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
				Controls.Remove(toolbox);
			base.Dispose(disposing);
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

		/// <summary>The page that shows the selected data set definition.</summary>
		internal DataSetDefDesignerCtrl DataSetDefDesigner
		{
			get { return dataSetDefDesigner; }
		}

		/// <summary>Opens the wizard that adds the database's absent tables, fields and relations.</summary>
		internal void ImportAbsentObjects()
		{
			using (ImportNewFieldsForm form = new ImportNewFieldsForm())
				form.ShowDialog(this);
			RefreshToolbox();
			dataSetDefDesigner.RefreshDiagram();
		}

		/// <summary>Checks the schema and shows SchemaChecker's report.</summary>
		internal void VerifySchema()
		{
			SchemaChecker checker = new SchemaChecker();
			bool valid = checker.Check(schema);
			string[] lines = new string[checker.Codes.Count];
			for (int i = 0; i < lines.Length; i++)
				lines[i] = Consts.FormatWarning(checker, i);
			MessageBox.Show(this, string.Join(Environment.NewLine, lines), Consts.ReportTitle, MessageBoxButtons.OK,
				valid ? MessageBoxIcon.Information : MessageBoxIcon.Warning);
		}

		/// <summary>Fills the toolbox tree from the schema.</summary>
		internal void RefreshToolbox()
		{
			toolbox.BeginUpdate();
			toolbox.Nodes.Clear();
			TreeNode group = AddNode(toolbox.Nodes, Consts.ConnectionsGroupName, null, 0);
			foreach (Connection connection in schema.Connections)
				AddNode(group.Nodes, connection.Name, connection, 1);
			group = AddNode(toolbox.Nodes, Consts.TablesGroupName, null, 0);
			foreach (Table table in schema.Tables)
			{
				TreeNode tableNode = AddNode(group.Nodes, table.Name, table, Consts.ValidationCode5);
				foreach (TableField field in table.Fields)
					AddNode(tableNode.Nodes, field.Name, field, Consts.ValidationCode4);
			}
			group = AddNode(toolbox.Nodes, Consts.RelationsGroupName, null, 0);
			foreach (Relation relation in schema.Relations)
				AddNode(group.Nodes, relation.Name, relation, Consts.ValidationCode12);
			group = AddNode(toolbox.Nodes, Consts.DataSetsGroupName, null, 0);
			foreach (DataSetDef dataSetDef in schema.DataSetDefs)
				AddNode(group.Nodes, dataSetDef.Name, dataSetDef, 2);
			foreach (TreeNode node in toolbox.Nodes)
				node.Expand();
			toolbox.EndUpdate();
		}

		private static TreeNode AddNode(TreeNodeCollection nodes, string text, object tag, int image)
		{
			TreeNode node = nodes.Add(text);
			node.Tag = tag;
			node.ImageIndex = node.SelectedImageIndex = image;
			return node;
		}

		private static void Toolbox_AfterSelect(object sender, TreeViewEventArgs e)
		{
			if (current == null)
				return;
			if (e.Node.Tag is DataSetDef)
				current.dataSetDefDesigner.SchemaObject = e.Node.Tag;
			else
				current.objectProperties.SelectedObject = e.Node.Tag;
		}

		/// <summary>
		/// The toolbox icon at an index: 0 a group, 1 a connection, 2 a data set, 4
		/// (ValidationCode4) a field, 5 a table, 9 an SQL-based table, 12 a relation.
		/// </summary>
		private static Bitmap MakeIcon(int index)
		{
			Bitmap icon = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(icon))
			{
				if (index == 0)
				{
					g.FillRectangle(Brushes.Goldenrod, 1, 4, 14, 10);
					g.FillRectangle(Brushes.Goldenrod, 1, 2, 6, 3);
				}
				else if (index == 1)
				{
					g.FillEllipse(Brushes.SteelBlue, 2, 2, 12, 12);
				}
				else if (index == 2 || index == Consts.ValidationCode5 || index == Consts.ValidationCode9)
				{
					g.FillRectangle(index == 2 ? Brushes.SeaGreen : Brushes.White, 1, 2, 14, 12);
					g.FillRectangle(index == Consts.ValidationCode9 ? Brushes.DarkOrange : Brushes.SteelBlue, 1, 2, 14, 4);
					g.DrawRectangle(Pens.DimGray, 1, 2, 13, 11);
					g.DrawLine(Pens.DimGray, 1, 9, 14, 9);
					g.DrawLine(Pens.DimGray, 7, 6, 7, 13);
				}
				else if (index == Consts.ValidationCode4)
				{
					g.FillRectangle(Brushes.SteelBlue, 2, 6, 12, 4);
				}
				else if (index == Consts.ValidationCode12)
				{
					g.FillRectangle(Brushes.SteelBlue, 1, 1, 6, 6);
					g.FillRectangle(Brushes.SteelBlue, 9, 9, 6, 6);
					g.DrawLine(Pens.Black, 4, 4, 12, 12);
				}
			}
			return icon;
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
			// GetUniqueName gives the name back only when it is not empty and free in the list.
			bool valid = Schema.GetUniqueName(list, name, name, obj) == name;
			if (!valid)
			{
				MessageBox.Show(form, string.Format(CultureInfo.CurrentUICulture, Consts.RenameFailedMessage, Consts.GetObjectTypeName(obj), name),
					Consts.DesignerTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				nameProperty.SetValue(obj, oldValue, null);
			}
			return valid;
		}
	}

	/// <summary>
	/// The diagram of the schema's tables and the relations between them; the main window's
	/// toolbox shows them.
	/// </summary>
	internal class SchemaDiagramCtrl : UserControl
	{
		/// <summary>Adds the relation to the schema (unless it is there) and shows it.</summary>
		internal void AddRelation(Relation relation)
		{
			Schema schema = relation.Schema != null ? relation.Schema : MainForm.CurrentSchema;
			if (schema.Relations.IndexOf(relation) == -1)
				schema.Relations.Add(relation);
			schema.Modified = true;
			MainForm form = MainForm.Toolbox.FindForm() as MainForm;
			if (form != null && form.Schema == schema)
				form.RefreshToolbox();
		}
	}
}
