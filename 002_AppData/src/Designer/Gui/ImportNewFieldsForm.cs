/*
 * Runs a wizard that adds database tables, columns and foreign-key relations that the current
 * schema lacks. On the welcome page the user picks a connection and object categories.
 * buttonOK_Click then calls InitializeImport to open a SchemaImporter. DoImportFields fills the
 * fields page with tables and columns the schema lacks, and DoImportRelations fills the relations
 * page with foreign keys whose tables exist or are being imported. The visible page decides what
 * Next/Finish and Back do, and on Finish DoOk turns the selected tree nodes into DbTable,
 * DbTableField and SimpleRelation objects.
 */
namespace App.Data.Designer.Gui
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.Collections.Specialized;
	
	using App.Data.Design;
	using App.Data.SchemaObjects;
	
	using System.Windows.Forms;
	using System.Data;
	using System.ComponentModel;
	using System.Globalization;

	public class ImportNewFieldsForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Button buttonBack;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Panel panel1;
		private ImportWelcomeScreenCtrl importWelcomeScreenCtrl1;
		private ImportNewObjectsCtrl importFieldsControl;
		private ImportNewObjectsCtrl importRelationsControl;
		private System.Windows.Forms.Button buttonOK;

		/// <summary>
		/// Created anew by InitializeImport on each Next from the welcome page; its InternalDataSet
		/// feeds the fields page and its Keys feed the relations page.
		/// </summary>
		private App.Data.Design.SchemaImporter importer;
		private Container components = null;
		/// <summary>
		/// Connection chosen on the welcome page; stays null until a Connection is selected, after
		/// which every import and every lookup by database table name is scoped to it.
		/// </summary>
		private Connection current_connection = null;
		/// <summary>
		/// Database names of tables that are new to the schema and currently selected on the fields
		/// page; DoImportRelations rebuilds it and uses it to admit foreign keys that touch such
		/// tables.
		/// </summary>
		private StringCollection only_imported_names = new StringCollection();

		public ImportNewFieldsForm()
		{
			InitializeComponent();

			// Code touching MainForm's schema and toolbox is skipped when the form is hosted in
			// the designer.
			if (!DesignMode)
			{
				importWelcomeScreenCtrl1.Dock = DockStyle.Fill;

				// The two list pages stay hidden until Next docks and shows one of them.
				importFieldsControl.Visible = false;						
				importRelationsControl.Visible = false;						
				
				importFieldsControl.AvailableTreeView.ImageList = 
					importFieldsControl.SelectedTreeView.ImageList = MainForm.Toolbox.ImageList;

				importRelationsControl.AvailableTreeView.ImageList =
					importRelationsControl.SelectedTreeView.ImageList = MainForm.Toolbox.ImageList;

				importRelationsControl.AvailableTreeView.ShowLines = 
					importRelationsControl.SelectedTreeView.ShowLines = false;

				importRelationsControl.AvailableTreeView.FullRowSelect = 
					importRelationsControl.SelectedTreeView.FullRowSelect = true;

				// The first category is checked by default; InitializeImport reads checked indices
				// 0, 1 and 2 as tables, views and aliases.
				importWelcomeScreenCtrl1.checkBoxTables.SetItemCheckState(0, System.Windows.Forms.CheckState.Checked);

				for (int i = 0; i < MainForm.CurrentSchema.Connections.Count; i++)
					importWelcomeScreenCtrl1.dbConnectionsComboBox.Items.Add(MainForm.CurrentSchema.Connections[i]);

				// Preselects the first connection; with no connections the index stays -1 and Next
				// shows a warning instead of importing.
				if (MainForm.CurrentSchema.Connections.Count > 0)
					importWelcomeScreenCtrl1.dbConnectionsComboBox.SelectedIndex = 0;
			}
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.panel2 = new System.Windows.Forms.Panel();
			this.buttonOK = new System.Windows.Forms.Button();
			this.buttonBack = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.importRelationsControl = new ImportNewObjectsCtrl();
			this.importFieldsControl = new ImportNewObjectsCtrl();
			this.importWelcomeScreenCtrl1 = new ImportWelcomeScreenCtrl();
			this.panel2.SuspendLayout();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel2
			// 
			this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.buttonBack,
																				 this.buttonCancel,
																				 this.buttonOK});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel2.Location = new System.Drawing.Point(0, 333);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(570, 40);
			this.panel2.TabIndex = 1;
			// 
			// buttonOK
			// 
			this.buttonOK.Location = new System.Drawing.Point(400, 8);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 1;
			this.buttonOK.Text = "Next >";
			this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
			// 
			// buttonBack
			// 
			this.buttonBack.Enabled = false;
			this.buttonBack.Location = new System.Drawing.Point(320, 8);
			this.buttonBack.Name = "buttonBack";
			this.buttonBack.TabIndex = 0;
			this.buttonBack.Text = "< Back";
			this.buttonBack.Click += new System.EventHandler(this.buttonBack_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.Location = new System.Drawing.Point(480, 8);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 2;
			this.buttonCancel.Text = "Cancel";
			// 
			// panel1
			// 
			this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.importRelationsControl,
																				 this.importFieldsControl,
																				 this.importWelcomeScreenCtrl1});
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(570, 330);
			this.panel1.TabIndex = 0;
			// 
			// importRelationsControl
			// 
			this.importRelationsControl.AvailableObjectsText = "&Available relations:";
			this.importRelationsControl.BottomText = "Press Finish to insert selected objects to the schema. Press Cancel to exit.";
			this.importRelationsControl.Location = new System.Drawing.Point(336, 24);
			this.importRelationsControl.Name = "importRelationsControl";
			this.importRelationsControl.SelectedObjectsText = "&Selected relations:";
			this.importRelationsControl.Size = new System.Drawing.Size(160, 264);
			this.importRelationsControl.TabIndex = 2;
			// 
			// importFieldsControl
			// 
			this.importFieldsControl.AvailableObjectsText = "&Available tables and fields:";
			this.importFieldsControl.BottomText = "Press Next if you have selected all necessary tables and fields. Press Cancel to" +
				" exit.";
			this.importFieldsControl.Location = new System.Drawing.Point(160, 24);
			this.importFieldsControl.Name = "importFieldsControl";
			this.importFieldsControl.SelectedObjectsText = "&Selected tables and fields:";
			this.importFieldsControl.Size = new System.Drawing.Size(136, 264);
			this.importFieldsControl.TabIndex = 1;
			// 
			// importWelcomeScreenCtrl1
			// 
			this.importWelcomeScreenCtrl1.Location = new System.Drawing.Point(16, 8);
			this.importWelcomeScreenCtrl1.Name = "importWelcomeScreenCtrl1";
			this.importWelcomeScreenCtrl1.Size = new System.Drawing.Size(104, 280);
			this.importWelcomeScreenCtrl1.TabIndex = 0;
			// 
			// ImportNewFieldsForm
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(570, 373);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel1,
																		  this.panel2});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ImportNewFieldsForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Add absent database objects";
			this.panel2.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Sets up a fresh import for the selected connection; called on every Next from the
		/// welcome page, so earlier selections on both list pages are discarded. Throws when the
		/// connection has no type, and buttonOK_Click shows that message.
		/// </summary>
		private void InitializeImport()
		{
			if (importWelcomeScreenCtrl1.dbConnectionsComboBox.SelectedItem is Connection)
				current_connection = (Connection)importWelcomeScreenCtrl1.dbConnectionsComboBox.SelectedItem;

			// A selected item that is not a Connection leaves current_connection as it was; if
			// that is null nothing is opened and the later steps return early because importer
			// stays null.
			if (current_connection == null)
				return ;
			if (current_connection.ConnectionType == ConnectionType.None)
				throw new Exception(Consts.SC_ERR_NO_CONN_TYPE);

			importFieldsControl.SelectedTreeView.Nodes.Clear();
			importFieldsControl.AvailableTreeView.Nodes.Clear();
			importRelationsControl.SelectedTreeView.Nodes.Clear();
			importRelationsControl.AvailableTreeView.Nodes.Clear();

			only_imported_names.Clear();

			importer = new SchemaImporter(MainForm.CurrentSchema, current_connection.ConnectionType);	

			// A category is included only if its index is among the list box's checked indices.
			importer.IncludeTables = importWelcomeScreenCtrl1.checkBoxTables.CheckedIndices.IndexOf(0) > -1;
			importer.IncludeViews = importWelcomeScreenCtrl1.checkBoxTables.CheckedIndices.IndexOf(1) > -1;
			importer.IncludeAliases = importWelcomeScreenCtrl1.checkBoxTables.CheckedIndices.IndexOf(2) > -1;

			importer.Open(current_connection.ConnectionString);
		}

		/// <summary>
		/// Fills the fields page with two groups: each table the importer read, showing only
		/// columns the matching schema table does not map yet, and each schema table defined by an
		/// SQL query on this connection, showing query result columns that have no field yet. Node
		/// tags tell DoOk what to build: a DataTable for a table new to the schema, a DbTable for
		/// an existing one, and a DataColumn or DataRow for each column.
		/// </summary>
		private void DoImportFields()
		{
			if (current_connection == null || importer == null)
				return ;

			Schema schema = MainForm.CurrentSchema;

			importFieldsControl.AvailableTreeView.Nodes.Clear();
			importFieldsControl.SelectedTreeView.Nodes.Clear();

			ArrayList tables = new ArrayList();
			for (int i = 0; i < schema.Tables.Count; i++)
			{
				DbTable sqlTable = schema.Tables[i] as DbTable;
				// Collects, once each, the schema tables on this connection that have a select
				// query.
				if (sqlTable != null && sqlTable.Connection == current_connection &&
					sqlTable.SelectCommandText.Length != 0 && tables.IndexOf(sqlTable) == -1)
					tables.Add(sqlTable);
			}
			// основная группа - добавляемые таблицы
			for (int i = 0; i < importer.InternalDataSet.Tables.Count; i++)
			{
				// Null when the schema has no table with this database name on the connection; the
				// node is then tagged with the DataTable so DoOk creates a new table.
				DbTable dbTable = C1DataSchemaManager.GetDBTable(current_connection, importer.InternalDataSet.Tables[i].TableName);
				TreeNode node = new TreeNode(importer.InternalDataSet.Tables[i].TableName);
				node.Tag = dbTable == null ? (object)importer.InternalDataSet.Tables[i] : dbTable;
				node.ImageIndex = node.SelectedImageIndex = Consts.ValidationCode5;

				for (int j = 0; j < importer.InternalDataSet.Tables[i].Columns.Count; j++)
				{
					DataColumn column = importer.InternalDataSet.Tables[i].Columns[j];
					// Columns the schema table already maps are not offered.
					if (C1DataSchemaManager.GetDBTableField(dbTable, column.ColumnName) != null) continue;
			
					TreeNode child = node.Nodes.Add(column.ColumnName);
					child.Tag = column;
					child.ImageIndex = child.SelectedImageIndex = Consts.ValidationCode4;
				}

				// Tables with nothing left to add are left out.
				if (node.Nodes.Count > 0)
					importFieldsControl.AvailableTreeView.Nodes.Add(node);
			}
			// дополнительная группа - таблицы схемы, заданные SQL-запросом
			for (int i = 0; i < tables.Count; i++)
			{
				DbTable currentTable = (DbTable)tables[i];

				TreeNode node = new TreeNode(currentTable.Name + Consts.SqlSuffix);
				node.Tag = currentTable;
				node.ImageIndex = node.SelectedImageIndex = Consts.ValidationCode9;

				// Reads the column layout of the table's query; each row describes one result
				// column by its ColumnName.
				DataTable dataTable = SchemaImporter.GetDataTableSchema(currentTable, null, CommandTypeEnum.Text);
				if (dataTable != null)
				{
					for (int j = 0; j < dataTable.Rows.Count; j++)
					{
						String columnName = (string)dataTable.Rows[j]["ColumnName"];

						// A result column counts as present when some field's DbFieldName matches
						// it ignoring case; only absent columns become child nodes, tagged with
						// their schema row.
						bool found = false;

						// поля 
						for (int k = 0; k < currentTable.Fields.Count; k++)
							if (string.Compare(((DbTableField)currentTable.Fields[k]).DbFieldName, columnName, true, CultureInfo.InvariantCulture) == 0)
							{
								found = true;
								break;
							}
						if (!found)
						{
							TreeNode child = node.Nodes.Add(columnName);
							child.Tag = dataTable.Rows[j];
							child.ImageIndex = child.SelectedImageIndex = Consts.ValidationCode4; 
						}
					}
				}
				// вставляем узел, если есть хоть одна колонка
				if (node.Nodes.Count > 0)
					importFieldsControl.AvailableTreeView.Nodes.Add(node);
			}
		}
		
		/// <summary>
		/// Lists importer foreign keys that could become new relations. A key qualifies when each
		/// of its tables either exists in the schema or is selected for import. If both tables
		/// exist, the key is listed unless the schema already relates them on the same columns.
		/// Otherwise every key column of each new table must be among that table's selected
		/// columns. Relation choices are cleared on each call.
		/// </summary>
		private void DoImportRelations()
		{
			if (current_connection == null || importer == null)
				return ;

			Schema schema = MainForm.CurrentSchema;

			only_imported_names.Clear();

			importRelationsControl.AvailableTreeView.Nodes.Clear();
			importRelationsControl.SelectedTreeView.Nodes.Clear();
				
			// Only nodes tagged with a DataTable are new tables; when the fields page was skipped
			// its tree was cleared by InitializeImport, so only keys between existing tables can
			// pass.
			foreach (TreeNode tableNode in importFieldsControl.SelectedTreeView.Nodes)
				if (tableNode.Tag is DataTable)
					only_imported_names.Add(((DataTable)tableNode.Tag).TableName);

			foreach (SchemaImporter.C1ForeignKey key in importer.Keys.Values)
			{
				DbTable parentTable = C1DataSchemaManager.GetDBTable(current_connection, key.ParentTable);
				DbTable childTable = C1DataSchemaManager.GetDBTable(current_connection, key.ChildTable);

				// Example: a key from an existing table to a new table is skipped unless that new
				// table is selected on the fields page.
				if ((parentTable == null && only_imported_names.IndexOf(key.ParentTable) == -1) || 
					(childTable == null && only_imported_names.IndexOf(key.ChildTable) == -1))
					continue ;

				// полное соответствие(устанавливаются ссылки также)
				if (parentTable != null && childTable != null)
				{
					// недобавляемая таблица
					
					// проверка если отношений у схемы больше нет
					bool found = false;
					for (int i = 0; i < schema.Relations.Count; i++)
					{
						bool f = false;
						
						// Any relation between the same parent and child counts as existing; a
						// SimpleRelation counts only if, for every key column pair, some join's
						// database field names match both sides ignoring case.
						if (schema.Relations[i].Parent == parentTable && schema.Relations[i].Child == childTable)
						{
							f = true;
							if (schema.Relations[i] is SimpleRelation)
							{
								SimpleRelation relation = (SimpleRelation)schema.Relations[i];
								// Key columns are paired by index, so ParentKeys[j] and
								// ChildKeys[j] describe one join.
								for (int j = 0; j < key.ChildKeys.Count; j++)
								{
									bool tf = false;
									for (int k = 0; k < relation.Joins.Count; k++)
									{
										JoinCondition joinCondition = relation.Joins[k];
										if (joinCondition.ParentField is DbTableField &&
											joinCondition.ChildField is DbTableField)
										{
											DbTableField p = (DbTableField)joinCondition.ParentField;
											DbTableField c = (DbTableField)joinCondition.ChildField;

											if (string.Compare(p.DbFieldName, key.ParentKeys[j], true, CultureInfo.InvariantCulture) == 0 &&
												string.Compare(c.DbFieldName, key.ChildKeys[j], true, CultureInfo.InvariantCulture) == 0 )
											{
												tf = true;
											}
										}
									}
									if (!tf)
									{
										f = false;
										break ;
									}
								}
							}
						}

						if (f)
						{
							found = true;
							break ;
						}
					}
					
					if (!found)
					{
						TreeNode node = importRelationsControl.AvailableTreeView.Nodes.Add(key.ParentTable + " - " + key.ChildTable);
						node.ImageIndex = node.SelectedImageIndex = Consts.ValidationCode12;
						node.Tag = key;
					}
				}
				// частичное соответствние
				else
				{
					// Turns false as soon as a key column of a new table is not among that table's
					// selected columns.
					bool fullMatch = true;
					
					// проверка родительской таблицы если она не добавляется
					if (parentTable == null)
					{
						TreeNode parent = null;
						
						for (int i  = 0; i < importFieldsControl.SelectedTreeView.Nodes.Count; i++)
							if (importFieldsControl.SelectedTreeView.Nodes[i].Tag is DataTable)
							{
								DataTable dataTable = (DataTable)importFieldsControl.SelectedTreeView.Nodes[i].Tag;

								if (string.Compare(dataTable.TableName, key.ParentTable, true, CultureInfo.InvariantCulture) == 0)
								{
									parent = importFieldsControl.SelectedTreeView.Nodes[i];
									break ;
								}
							}
						// The new parent table is not selected on the fields page, so the key is
						// dropped.
						if (parent == null)
							continue ;

						// Each parent key column must be a selected child node tagged with a
						// DataColumn; a key on two columns fails if only one of them was selected.
						for (int i = 0; i < key.ParentKeys.Count; i++)
						{
							bool found = false;
							for (int j = 0; j < parent.Nodes.Count; j++)
								if (parent.Nodes[j].Tag is DataColumn)
								{
									DataColumn dataColumn = (DataColumn)parent.Nodes[j].Tag;
									if (string.Compare(dataColumn.ColumnName, key.ParentKeys[i], true, CultureInfo.InvariantCulture) == 0)
									{
										found = true;
										break ;
									}
								}
							if (!found)
							{
								fullMatch = false;
								break;
							}
						}
					}
					// проверка дочерней таблицы если она не добавляется
					if (fullMatch)
					{
                        if (childTable == null)
						{
							TreeNode child = null;
						
							for (int i  = 0; i < importFieldsControl.SelectedTreeView.Nodes.Count; i++)
								if (importFieldsControl.SelectedTreeView.Nodes[i].Tag is DataTable)
								{
									DataTable dataTable = (DataTable)importFieldsControl.SelectedTreeView.Nodes[i].Tag;

							if (string.Compare(dataTable.TableName, key.ChildTable, true, CultureInfo.InvariantCulture) == 0)
							{
										child = importFieldsControl.SelectedTreeView.Nodes[i];
										break ;
									}
								}
							// As with the parent, an unselected new child table drops the key.
							if (child == null)
								continue ;

							for (int i = 0; i < key.ChildKeys.Count; i++)
							{
								bool found = false;
								for (int j = 0; j < child.Nodes.Count; j++)
									if (child.Nodes[j].Tag is DataColumn)
									{
										DataColumn dataColumn = (DataColumn)child.Nodes[j].Tag;
										if (string.Compare(dataColumn.ColumnName, key.ChildKeys[i], true, CultureInfo.InvariantCulture) == 0)
										{
											found = true;
											break ;
										}
									}
								if (!found)
								{
									fullMatch = false;
									break;
								}
							}
						}
					}
					if (fullMatch)
					{
						TreeNode node = importRelationsControl.AvailableTreeView.Nodes.Add(key.ParentTable + " - " + key.ChildTable);
						node.ImageIndex = node.SelectedImageIndex = Consts.ValidationCode12;
						node.Tag = key;
					}
				}
			}
		}

		/// <summary>
		/// Applies the selections, fields page first and relations page second. Each selected table
		/// node yields its existing DbTable or a new one on this connection, and each selected
		/// column node yields a new DbTableField on that table.
		/// </summary>
		private void DoOk()
		{
			Schema schema = MainForm.CurrentSchema;

			for (int i = 0; i < importFieldsControl.SelectedTreeView.Nodes.Count; i++)
			{
				TreeNode node = importFieldsControl.SelectedTreeView.Nodes[i];
				DbTable dbTable = null;	
				
				if (node.Tag is DbTable)
					dbTable = (DbTable)node.Tag;
				else
				{
					DataTable table = (DataTable)node.Tag;
					dbTable = new DbTable(schema);
                    dbTable.Connection = current_connection;
					// The schema name comes from GetUniqueName, given the database table name and
					// that name followed by an underscore.
					dbTable.Name = Schema.GetUniqueName(schema.Tables, table.TableName + "_", table.TableName, dbTable);
					dbTable.DbTableName = table.TableName;
				}

				for (int j = 0; j < node.Nodes.Count; j++)
				{
					DbTableField f = new DbTableField(dbTable);
					// DataColumn tags come from imported tables and DataRow tags from
					// query-defined schema tables; each goes to its own AssignFieldProperties
					// overload.
					if (node.Nodes[j].Tag is DataColumn)
						SchemaImporter.AssignFieldProperties(f, (DataColumn)node.Nodes[j].Tag);
					else
						if (node.Nodes[j].Tag is DataRow)
							SchemaImporter.AssignFieldProperties(f, (DataRow)node.Nodes[j].Tag);

					C1DataSchemaManager.ReassignRefFieldNames(f);
				}

			}
			// Parent and child are looked up by database table name, so a relation to a table
			// created in the loop above depends on that lookup finding it.
			for (int i = 0; i < importRelationsControl.SelectedTreeView.Nodes.Count; i++)
			{
				TreeNode node = importRelationsControl.SelectedTreeView.Nodes[i];
				SchemaImporter.C1ForeignKey key = (SchemaImporter.C1ForeignKey)node.Tag;

				SimpleRelation relation = new SimpleRelation(schema);
				// The node text, parent and child database names joined by a dash, is the basis of
				// the relation name.
				relation.Name = Schema.GetUniqueName(schema.Relations, node.Text  + "_", node.Text);
				relation.Parent = C1DataSchemaManager.GetDBTable(current_connection, key.ParentTable);
				relation.Child = C1DataSchemaManager.GetDBTable(current_connection, key.ChildTable);

				// One JoinCondition per key column pair, matched by index; each field is looked up
				// by its database name on the resolved table.
				for (int j = 0; j < key.ChildKeys.Count; j++)
				{
					JoinCondition join = new JoinCondition(relation.Joins);
					join.ParentField = C1DataSchemaManager.GetDBTableField(relation.Parent, key.ParentKeys[j]);
					join.ChildField = C1DataSchemaManager.GetDBTableField(relation.Child, key.ChildKeys[j]);
				}	

				MainForm.SchemaDiagram.AddRelation(relation);
			}
		}

		/// <summary>
		/// Acts as Next or Finish depending on the visible page; once its DialogResult is OK, the
		/// modal dialog also closes after this handler returns, so Finish runs DoOk and exits.
		/// </summary>
		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			if (importWelcomeScreenCtrl1.Visible)
			{
				if (importWelcomeScreenCtrl1.dbConnectionsComboBox.SelectedIndex == -1)
				{
					System.Windows.Forms.MessageBox.Show(Consts.SelectConnectionMessage, Consts.DesignerTitle,
						MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return ;
				}

				try
				{
					// The wait cursor covers opening and reading the connection; finally resets it
					// even when that throws.
					MainForm.Toolbox.Cursor = System.Windows.Forms.Cursors.WaitCursor;

					InitializeImport();

					if (importWelcomeScreenCtrl1.checkBoxFields.Checked)
					{
						DoImportFields();

						importFieldsControl.Visible = true;
						importFieldsControl.Dock = DockStyle.Fill;
						
						// Without relations the fields page is the last one, so Next becomes
						// Finish.
						if (!importWelcomeScreenCtrl1.checkBoxRelations.Checked)
						{
							buttonOK.DialogResult=System.Windows.Forms.DialogResult.OK;
							buttonOK.Text = Consts.FinishButtonText;
							importFieldsControl.BottomText = Consts.FinishPageHint;
						}
						else
							importFieldsControl.BottomText = Consts.NextPageHint;

						importWelcomeScreenCtrl1.Visible = false;
						buttonBack.Enabled = true;
					}
					else
						if (importWelcomeScreenCtrl1.checkBoxRelations.Checked)
						{
							// With only relations checked the fields page is skipped and the
							// relations page is the last one.
							DoImportRelations();

							importRelationsControl.Dock = DockStyle.Fill;
							importRelationsControl.Visible = true;
							buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
							buttonOK.Text = Consts.FinishButtonText;

							importWelcomeScreenCtrl1.Visible = false;
							buttonBack.Enabled = true;
						}
						else
							System.Windows.Forms.MessageBox.Show(Consts.NoCategoryCheckedMessage, Consts.DesignerTitle, 
								MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
				catch (Exception ex)
				{
					// Any failure, such as a connection without a type, is reported and the wizard
					// stays on the welcome page.
					System.Windows.Forms.MessageBox.Show(ex.Message, Consts.DesignerTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				finally
				{
					MainForm.Toolbox.Cursor = System.Windows.Forms.Cursors.Default;
				}
			}
			else
				if (importFieldsControl.Visible)
				{
					// With relations unchecked this click is Finish.
					if (!importWelcomeScreenCtrl1.checkBoxRelations.Checked)
					{
						DoOk();
						return ;
					}
					else
					{
						// Relation candidates are computed from the fields just selected, before
						// the page switch.
						DoImportRelations();

						buttonOK.Text = Consts.FinishButtonText;
						buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;

						importRelationsControl.Dock = DockStyle.Fill;
						importRelationsControl.Visible = true;
						importFieldsControl.Visible = false;

						return ;
					}
				}
				else
					DoOk();
		}

		/// <summary>
		/// Steps back one page and turns Finish back into Next with no DialogResult, so the button
		/// stops closing the dialog. Selections are kept until Next from the welcome page re-runs
		/// InitializeImport.
		/// </summary>
		private void buttonBack_Click(object sender, System.EventArgs e)
		{
			if (importFieldsControl.Visible)
			{
				importWelcomeScreenCtrl1.Dock = DockStyle.Fill;
				importWelcomeScreenCtrl1.Visible = true;
				importFieldsControl.Visible = false;
				buttonBack.Enabled = false;

				buttonOK.DialogResult = System.Windows.Forms.DialogResult.None;
				buttonOK.Focus();
				buttonOK.Text = Consts.NextButtonText;
				
				return ;
			}

			if (importRelationsControl.Visible)
			{
				// From the relations page, returns to the fields page only if that page was part
				// of this run.
				if (importWelcomeScreenCtrl1.checkBoxFields.Checked)
				{
					importFieldsControl.Dock = DockStyle.Fill;
					importFieldsControl.Visible = true;
				}
				else
				{
					importWelcomeScreenCtrl1.Dock = DockStyle.Fill;
					importWelcomeScreenCtrl1.Visible = true;
					buttonBack.Enabled = false;
				}

				importRelationsControl.Visible = false;
					
				buttonOK.DialogResult = System.Windows.Forms.DialogResult.None;
				buttonOK.Focus();
				buttonOK.Text = Consts.NextButtonText;
			}
		}
	}
}
