namespace C1.Data.Express
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.IO;
	using System.Text;
	using App.Data;
	using App.Data.InternalImpl;
	using App.Data.SchemaObjects;

	public delegate void ExpressGenerateSqlEventHandler(object sender, ExpressGenerateSqlEventArgs e);

	/// <summary>
	/// A connection to a database, with the express tables bound to it and the relations between
	/// them. It builds and keeps their schema: one connection, a table per express table, a
	/// relation per express relation, and one data set definition with a view of each table and a
	/// view relation of each relation. Its data set is made from that definition and filled when
	/// first asked for.
	/// </summary>
	public class C1ExpressConnection : Component
	{
		/// <summary>The names of the schema's connection and data set definition.</summary>
		internal const string SchemaConnectionName = "Connection";
		internal const string DataSetDefName = "DataSet";

		private Schema schema;
		private ExpressSchemaDef schemaDef;
		private ExpressDataSet dataSet;
		private ArrayList expressTables = new ArrayList();
		private C1ExpressRelationCollection relations;
		private DiagramSessionPools objectPool;

		/// <summary>Raised before the data set's changes are written; a status other than Continue stops the update.</summary>
		public event UpdateEventHandler BeforeUpdate;
		/// <summary>Raised after the data set's changes were written, with the errors met.</summary>
		public event UpdateEventHandler AfterUpdate;
		/// <summary>Raised before a row is written; the handler may replace the commands or skip the row.</summary>
		public event UpdateRowEventHandler BeforeUpdateRow;
		/// <summary>Raised after a row was written, with its errors and the SQL result.</summary>
		public event UpdateRowEventHandler AfterUpdateRow;
		/// <summary>Raised before the SELECT of a table is made; the handler may give its own command or SQL.</summary>
		public event ExpressGenerateSqlEventHandler BeforeGenerateSql;
		/// <summary>Raised after the SELECT of a table was made from its clauses.</summary>
		public event ExpressGenerateSqlEventHandler AfterGenerateSql;

		public C1ExpressConnection()
		{
			schemaDef = new ExpressSchemaDef(this);
			relations = new C1ExpressRelationCollection(this);
			Schema newSchema = new Schema();
			Connection connection = new Connection(newSchema);
			connection.Name = SchemaConnectionName;
			newSchema.Connections.Add(connection);
			new DataSetDef(newSchema).Name = DataSetDefName;
			AttachToSchema(newSchema);
		}

		#region ** public properties
		/// <summary>The provider the connection goes through.</summary>
		[DefaultValue(ConnectionType.None)]
		public ConnectionType ConnectionType
		{
			get { return SchemaConnection.ConnectionType; }
			set { SchemaConnection.ConnectionType = value; }
		}

		public string ConnectionString
		{
			get { return SchemaConnection.ConnectionString; }
			set { SchemaConnection.ConnectionString = value; }
		}

		/// <summary>The .NET data provider a connection of type Custom goes through.</summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public CustomProviderInfo CustomProviderInfo
		{
			get { return SchemaConnection.CustomProviderInfo; }
		}

		/// <summary>The relations between the connection's tables.</summary>
		public C1ExpressRelationCollection Relations
		{
			get { return relations; }
		}

		/// <summary>The data set of the connection's tables, filled when first asked for.</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public C1DataSet DataSet
		{
			get
			{
				if (dataSet == null)
				{
					dataSet = new ExpressDataSet(this);
					dataSet.DataSetDefName = DataSetDefName;
				}
				return dataSet;
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public DiagramSessionPools ObjectPool
		{
			get { return objectPool; }
			set { objectPool = value; }
		}
		#endregion

		#region ** internal members
		internal Schema Schema
		{
			get { return schema; }
		}

		internal Connection SchemaConnection
		{
			get { return schema.Connections[SchemaConnectionName]; }
		}

		internal DataSetDef DataSetDef
		{
			get { return schema.DataSetDefs[DataSetDefName]; }
		}

		/// <summary>The C1ExpressTable objects bound to the connection.</summary>
		internal ArrayList ExpressTablesArray
		{
			get { return expressTables; }
		}

		/// <summary>The provider's connection the connection opened itself; null before it opens.</summary>
		internal IComponent OwnDBConnection
		{
			get { return SchemaConnection.DbConnection as IComponent; }
		}

		/// <summary>The express table of that name (compared without regard to case), or null.</summary>
		internal C1ExpressTable FindTable(string name)
		{
			foreach (C1ExpressTable table in expressTables)
			{
				if (string.Compare(table.Name, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
					return table;
			}
			return null;
		}

		/// <summary>The data set is made anew from the schema when next asked for.</summary>
		internal void ResetDataSet()
		{
			dataSet = null;
		}

		/// <summary>
		/// The data set's changes reach the connection's schema component, and its tables are
		/// filled. A data set made before this call is made anew from the schema as it is now;
		/// during the data set's first structure refresh the data set is kept.
		/// </summary>
		internal void RefreshDataSet()
		{
			if (dataSet != null && dataSet.SchemaDefComp == schemaDef)
				dataSet = null;
			C1DataSet current = DataSet;
			current.SchemaDefComp = schemaDef;
			current.Fill();
		}

		/// <summary>Binds the table to the connection: a database table of the schema and a view of it in the data set definition.</summary>
		internal void AddTable(C1ExpressTable expressTable)
		{
			DbTable table = new DbTable(schema);
			table.Name = Schema.GetUniqueName(schema.Tables, ExpressStrings.ExpressTableLabel, ExpressStrings.ExpressTableLabel);
			table.Connection = SchemaConnection;
			TableView view = new TableView(DataSetDef, table);
			view.Name = Schema.GetUniqueName(DataSetDef.TableViews, ExpressStrings.ExpressTableLabel, ExpressStrings.ExpressTableLabel);
			expressTables.Add(expressTable);
			expressTable.Attach(this, view);
			ResetDataSet();
		}

		/// <summary>Unbinds the table: its relations, its view and the schema table it was made with go.</summary>
		internal void RemoveTable(C1ExpressTable expressTable)
		{
			for (int i = relations.Count - 1; i >= 0; i--)
			{
				if (relations[i].ParentTable == expressTable || relations[i].ChildTable == expressTable)
					relations.RemoveAt(i);
			}
			TableView view = expressTable.TableView;
			DataSetDef.TableViews.Remove(view);
			if (view.Table is DbTable)
				schema.Tables.Remove(view.Table);
			expressTables.Remove(expressTable);
			expressTable.Attach(null, null);
			ResetDataSet();
		}

		/// <summary>The schema as XML.</summary>
		internal static string SaveExpressSchemaToString(Schema schema)
		{
			MemoryStream stream = new MemoryStream();
			schema.Save(stream);
			return Encoding.UTF8.GetString(stream.ToArray());
		}

		/// <summary>A schema read from XML that SaveExpressSchemaToString wrote.</summary>
		internal Schema LoadSchemaFromString(string schemaXml)
		{
			Schema loaded = Schema.Load(new MemoryStream(Encoding.UTF8.GetBytes(schemaXml)));
			loaded.IsExpress = true;
			return loaded;
		}

		/// <summary>
		/// The connection takes the schema: each view of its data set definition is bound to the
		/// express table of that name, or to a new one, and each view relation to an express
		/// relation. Tables without a view are unbound.
		/// </summary>
		internal void AttachToSchema(Schema newSchema)
		{
			newSchema.IsExpress = true;
			schema = newSchema;
			schemaDef.Schema = newSchema;
			ResetDataSet();

			ArrayList oldTables = new ArrayList(expressTables);
			expressTables.Clear();
			foreach (TableView view in DataSetDef.TableViews)
			{
				C1ExpressTable expressTable = null;
				foreach (C1ExpressTable oldTable in oldTables)
				{
					if (string.Compare(oldTable.Name, view.Name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
						expressTable = oldTable;
				}
				if (expressTable == null)
					expressTable = new C1ExpressTable();
				oldTables.Remove(expressTable);
				expressTables.Add(expressTable);
				expressTable.Attach(this, view);
				expressTable.RefreshExpressFields();
			}
			foreach (C1ExpressTable oldTable in oldTables)
				oldTable.Attach(null, null);

			relations.ClearRelations();
			foreach (ViewRelation viewRelation in DataSetDef.ViewRelations)
			{
				relations.AddRelation(new C1ExpressRelation(this, viewRelation.Relation.Name,
					viewRelation.ParentName, viewRelation.ChildName));
			}
		}
		#endregion

		#region ** hooks of the schema component
		internal DataSetEventStatusEnum OnBeforeExpressUpdate()
		{
			UpdateEventArgs e = new UpdateEventArgs(DataSetEventStatusEnum.Continue, null);
			if (BeforeUpdate != null)
				BeforeUpdate(this, e);
			return e.Status;
		}

		internal DataSetEventStatusEnum OnAfterExpressUpdate(DataSetEventStatusEnum status, Exception errors)
		{
			UpdateEventArgs e = new UpdateEventArgs(status, errors);
			if (AfterUpdate != null)
				AfterUpdate(this, e);
			return e.Status;
		}

		internal RowEventStatusEnum OnBeforeUpdateRow(DiagramSession diagramSession, C1DataRow row,
			ref object insertCommand, ref object deleteCommand, ref object updateCommand, ref object selectCommand)
		{
			UpdateRowEventArgs e = new UpdateRowEventArgs(row, RowEventStatusEnum.Continue, null, SqlResultStatusEnum.Continue,
				insertCommand, deleteCommand, updateCommand, selectCommand);
			if (BeforeUpdateRow != null)
				BeforeUpdateRow(this, e);
			insertCommand = e.InsertCommand;
			deleteCommand = e.DeleteCommand;
			updateCommand = e.UpdateCommand;
			selectCommand = e.SelectCommand;
			return e.Status;
		}

		internal RowEventStatusEnum OnAfterUpdateRow(DiagramSession diagramSession, C1DataRow row,
			RowEventStatusEnum status, ref Exception errors, ref SqlResultStatusEnum sqlStatus,
			object insertCommand, object deleteCommand, object updateCommand, object selectCommand)
		{
			UpdateRowEventArgs e = new UpdateRowEventArgs(row, status, errors, sqlStatus,
				insertCommand, deleteCommand, updateCommand, selectCommand);
			if (AfterUpdateRow != null)
				AfterUpdateRow(this, e);
			errors = e.Errors;
			sqlStatus = e.SqlStatus;
			return e.Status;
		}

		internal DataSetEventStatusEnum OnBeforeGenerateSql(TableView diagEntity, FilterConditions filter,
			DataSetEventStatusEnum status, ref object command, ref string sql)
		{
			ExpressGenerateSqlEventArgs e = new ExpressGenerateSqlEventArgs(diagEntity, filter, status, command, sql);
			if (BeforeGenerateSql != null)
				BeforeGenerateSql(this, e);
			command = e.Command;
			sql = e.Sql;
			return e.Status;
		}

		internal DataSetEventStatusEnum OnAfterGenerateSql(TableView diagEntity, FilterConditions filter,
			DataSetEventStatusEnum status, ref object command, ref string sql, string clauseFields,
			string clauseFrom, string clauseWhere, string clauseOrderBy)
		{
			ExpressGenerateSqlEventArgs e = new ExpressGenerateSqlEventArgs(diagEntity, filter, status, command, sql,
				clauseFields, clauseFrom, clauseWhere, clauseOrderBy);
			if (AfterGenerateSql != null)
				AfterGenerateSql(this, e);
			command = e.Command;
			sql = e.Sql;
			return e.Status;
		}
		#endregion
	}
}
