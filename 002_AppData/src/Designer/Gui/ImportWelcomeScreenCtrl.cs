using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Util.Localization;

namespace App.Data.Designer.Gui
{
	/// <summary>
	/// First page of the import wizard: the connection to import from, the kinds of database
	/// objects to list (tables, views, aliases), and whether to import fields and relations.
	/// </summary>
	public class ImportWelcomeScreenCtrl : UserControl
	{
		internal ComboBox dbConnectionsComboBox;
		internal CheckedListBox checkBoxTables;
		internal CheckBox checkBoxFields;
		internal CheckBox checkBoxRelations;
		private Label labelConnection;
		private Label labelObjects;

		public ImportWelcomeScreenCtrl()
		{
			labelConnection = new Label();
			dbConnectionsComboBox = new ComboBox();
			labelObjects = new Label();
			checkBoxTables = new CheckedListBox();
			checkBoxFields = new CheckBox();
			checkBoxRelations = new CheckBox();

			labelConnection.Text = Consts.SelectConnectionMessage;
			labelConnection.SetBounds(16, 16, 400, 20);
			dbConnectionsComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
			dbConnectionsComboBox.SetBounds(16, 40, 300, 21);
			labelObjects.Text = T.Translate("Database objects:");
			labelObjects.SetBounds(16, 76, 400, 20);
			checkBoxTables.CheckOnClick = true;
			checkBoxTables.Items.AddRange(new object[] { Consts.TablesGroupName, Consts.ViewsGroupName, Consts.AliasesGroupName });
			checkBoxTables.SetBounds(16, 100, 300, 60);
			checkBoxFields.Text = Consts.AddAbsentFieldsCommand;
			checkBoxFields.Checked = true;
			checkBoxFields.SetBounds(16, 176, 300, 20);
			checkBoxRelations.Text = T.Translate("Add absent relations");
			checkBoxRelations.Checked = true;
			checkBoxRelations.SetBounds(16, 200, 300, 20);

			Controls.AddRange(new Control[] { labelConnection, dbConnectionsComboBox, labelObjects, checkBoxTables, checkBoxFields, checkBoxRelations });
			Size = new Size(570, 333);
		}
	}
}
