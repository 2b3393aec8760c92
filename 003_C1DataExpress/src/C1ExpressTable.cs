namespace C1.Data.Express
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Data;
	using App.Data;
	using App.Data.Design;
	using App.Data.SchemaObjects;

	/// <summary>
	/// A table of an express connection: a view in the connection's data set definition over a
	/// database table, the rows an SQL statement returns, or a composite table; its Fields are the
	/// view's fields.
	/// </summary>
	public class C1ExpressTable : Component
	{
		private C1ExpressConnection expressConnection;
		private TableView tableView;
		private C1ExpressFieldCollection fields;

		public C1ExpressTable()
		{
			fields = new C1ExpressFieldCollection(this);
		}

		public C1ExpressTable(C1ExpressConnection connection) : this()
		{
			ExpressConnection = connection;
		}

		#region ** public properties
		/// <summary>The connection the table is bound to; setting it makes the table's view in that connection's schema.</summary>
		public C1ExpressConnection ExpressConnection
		{
			get { return expressConnection; }
			set
			{
				if (value == expressConnection)
					return;
				if (expressConnection != null)
					expressConnection.RemoveTable(this);
				if (value != null)
					value.AddTable(this);
			}
		}

		/// <summary>The table's name, unique among the tables of its connection.</summary>
		public string Name
		{
			get { return tableView == null ? "" : tableView.Name; }
			set
			{
				if (value == null || value.Trim().Length == 0)
					throw new Exception(ExpressStrings.EmptyTableNameMessage);
				if (!NameRules.IsValidName(value))
					throw new Exception(ExpressStrings.InvalidTableNameMessage);
				C1ExpressTable table = expressConnection.FindTable(value);
				if (table != null && table != this)
					throw new Exception(ExpressStrings.TableNameNotUniqueMessage);
				tableView.Name = value;
				foreach (C1ExpressRelation relation in expressConnection.Relations)
					relation.RefreshSchemaRelName();
			}
		}

		/// <summary>The database table the table is bound to; empty for a composite table.</summary>
		public string DbTableName
		{
			get
			{
				DbTable table = tableView.Table as DbTable;
				return table == null ? "" : table.DbTableName;
			}
			set { OwnDbTable().DbTableName = value; }
		}

		/// <summary>The SQL whose rows the table holds in place of a database table's.</summary>
		[DefaultValue("")]
		public string SelectCommandText
		{
			get
			{
				DbTable table = tableView.Table as DbTable;
				return table == null ? "" : table.SelectCommandText;
			}
			set
			{
				DbTable table = OwnDbTable();
				table.SelectCommandText = value;
				table.DataMode = (value == null || value.Length == 0) ? DataModeEnum.Bound : DataModeEnum.SqlBased;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public C1ExpressFieldCollection Fields
		{
			get { return fields; }
		}

		/// <summary>The table's rows in the connection's data set.</summary>
		[Browsable(false)]
		public C1DataTable DataTable
		{
			get { return expressConnection.DataSet.GetTableView(tableView.Name); }
		}

		/// <summary>
		/// Makes the table's fields anew: those of the database table or SQL statement, read from
		/// the database, or those of the composite table.
		/// </summary>
		public void RetrieveFields()
		{
			if (!IsComposite)
			{
				DbTable table = (DbTable)tableView.Table;
				if (table.DbTableName.Length == 0 && !IsSqlBased)
					throw new Exception(ExpressStrings.DbTableNameNotSpecifiedMessage);
				DataTable columns;
				try
				{
					columns = ReadColumns(table);
				}
				catch (Exception e)
				{
					throw new Exception(ExpressStrings.RetrieveFieldsFailedMessage, e);
				}
				table.Fields.Clear();
				foreach (DataRow column in columns.Rows)
					SchemaImporter.AssignFieldProperties(new DbTableField(table), column);
			}
			tableView.RetrieveFields();
			RefreshExpressFields();
			expressConnection.ResetDataSet();
		}
		#endregion

		#region ** internal members
		internal TableView TableView
		{
			get { return tableView; }
		}

		internal bool IsComposite
		{
			get { return tableView.Table is CompositeTable; }
		}

		internal bool IsSqlBased
		{
			get
			{
				DbTable table = tableView.Table as DbTable;
				return table != null && table.DataMode == DataModeEnum.SqlBased;
			}
		}

		internal Schema Schema
		{
			get { return expressConnection == null ? null : expressConnection.Schema; }
		}

		internal string SchemaTableName
		{
			get { return tableView.TableName; }
		}

		internal string InternalConnectionString
		{
			get { return expressConnection == null ? "" : expressConnection.ConnectionString; }
		}

		internal void Attach(C1ExpressConnection connection, TableView view)
		{
			expressConnection = connection;
			tableView = view;
		}

		/// <summary>The table's view is based on the composite table; its fields go, to be bound anew to the composite's.</summary>
		internal void SetCompositeTable(CompositeTable ct)
		{
			fields.Clear();
			tableView.Table = ct;
			expressConnection.ResetDataSet();
		}

		/// <summary>The table's Fields are made anew, one for each field of its view.</summary>
		internal void RefreshExpressFields()
		{
			fields.Refresh(tableView.Fields);
		}

		/// <summary>The database table of the table; a composite table's view gets a new one.</summary>
		private DbTable OwnDbTable()
		{
			DbTable table = tableView.Table as DbTable;
			if (table == null)
			{
				fields.Clear();
				table = new DbTable(Schema);
				table.Name = Schema.GetUniqueName(Schema.Tables, ExpressStrings.ExpressTableLabel, ExpressStrings.ExpressTableLabel);
				table.Connection = expressConnection.SchemaConnection;
				tableView.Table = table;
			}
			expressConnection.ResetDataSet();
			return table;
		}

		/// <summary>The columns of the database table or SQL statement, read from the database (one row per column).</summary>
		private static DataTable ReadColumns(DbTable table)
		{
			Connection connection = table.Connection;
			try
			{
				connection.Open();
				IDbCommand command = connection.CreateCommand(table.DataMode == DataModeEnum.SqlBased
					? table.SelectCommandText : "SELECT * FROM " + connection.QuoteName(table.DbTableName));
				using (IDataReader reader = command.ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.KeyInfo))
					return reader.GetSchemaTable();
			}
			finally
			{
				connection.Close();
			}
		}
		#endregion
	}

	/// <summary>The fields of an express table; a field added gets a field in the table's view, a field removed loses it.</summary>
	public class C1ExpressFieldCollection : CollectionBase
	{
		private C1ExpressTable table;

		internal C1ExpressFieldCollection(C1ExpressTable table)
		{
			this.table = table;
		}

		public C1ExpressField this[int index]
		{
			get { return (C1ExpressField)List[index]; }
		}

		/// <summary>The field of that name (compared without regard to case), or null.</summary>
		public C1ExpressField this[string name]
		{
			get
			{
				foreach (C1ExpressField field in List)
				{
					if (string.Compare(field.Name, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
						return field;
				}
				return null;
			}
		}

		public int Add(C1ExpressField field)
		{
			return List.Add(field);
		}

		/// <summary>The fields are made anew for the view's fields, each attached to its own.</summary>
		internal void Refresh(TableViewFieldCollection viewFields)
		{
			InnerList.Clear();
			foreach (TableViewField viewField in viewFields)
			{
				C1ExpressField field = new C1ExpressField();
				field.SetOwnerTable(table);
				field.AttachTableViewField(viewField);
				InnerList.Add(field);
			}
		}

		protected override void OnInsert(int index, object value)
		{
			C1ExpressField field = (C1ExpressField)value;
			field.SetOwnerTable(table);
			field.CreateTableViewField();
		}

		protected override void OnRemove(int index, object value)
		{
			((C1ExpressField)value).RemoveTableViewField();
		}

		protected override void OnClear()
		{
			foreach (C1ExpressField field in InnerList)
				field.RemoveTableViewField();
		}
	}
}
