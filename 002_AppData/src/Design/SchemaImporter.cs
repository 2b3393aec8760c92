using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Data.Common;
using System.Globalization;
using App.Data.SchemaObjects;

namespace App.Data.Design
{
	/// <summary>
	/// Reads the structure of a database through a connection: its tables with their columns
	/// (into InternalDataSet) and its foreign keys (Keys, by name).
	/// </summary>
	internal class SchemaImporter
	{
		/// <summary>A foreign key of the database: the parent and child tables and their key columns, in order.</summary>
		internal class C1ForeignKey
		{
			private string parentTable;
			private string childTable;
			private StringCollection parentKeys = new StringCollection();
			private StringCollection childKeys = new StringCollection();

			internal C1ForeignKey(string parentTable, string childTable)
			{
				this.parentTable = parentTable;
				this.childTable = childTable;
			}

			internal string ParentTable
			{
				get { return parentTable; }
			}

			internal string ChildTable
			{
				get { return childTable; }
			}

			internal StringCollection ParentKeys
			{
				get { return parentKeys; }
			}

			internal StringCollection ChildKeys
			{
				get { return childKeys; }
			}
		}

		/// <summary>The extended property of an imported column that holds the provider's native type code.</summary>
		internal const string ProviderTypeProperty = "ProviderType";

		private Schema schema;
		private ConnectionType connectionType;
		private bool includeTables = true;
		private bool includeViews;
		private bool includeAliases;
		private DataSet internalDataSet = new DataSet();
		private Hashtable keys = new Hashtable();

		internal SchemaImporter(Schema schema, ConnectionType connectionType)
		{
			this.schema = schema;
			this.connectionType = connectionType;
		}

		internal bool IncludeTables
		{
			get { return includeTables; }
			set { includeTables = value; }
		}

		internal bool IncludeViews
		{
			get { return includeViews; }
			set { includeViews = value; }
		}

		internal bool IncludeAliases
		{
			get { return includeAliases; }
			set { includeAliases = value; }
		}

		/// <summary>One table per database table read, with its columns.</summary>
		internal DataSet InternalDataSet
		{
			get { return internalDataSet; }
		}

		/// <summary>The foreign keys read (C1ForeignKey by name).</summary>
		internal Hashtable Keys
		{
			get { return keys; }
		}

		/// <summary>
		/// Connects with the connection string and reads the structure of the database: the
		/// tables of the kinds asked for, with their columns and primary keys, and the foreign keys
		/// between them. The schema's connection of this type with this connection string names
		/// the provider.
		/// </summary>
		internal void Open(string connectionString)
		{
			if (connectionString == null || connectionString.Length == 0)
				throw new Exception(Consts.ConnectionStringMissingError);
			Connection connection = null;
			foreach (Connection c in schema.Connections)
				if (c.ConnectionType == connectionType && c.ConnectionString == connectionString)
					connection = c;
			if (connection == null)
			{
				connection = new Connection();
				connection.ConnectionType = connectionType;
				connection.ConnectionString = connectionString;
			}

			internalDataSet = new DataSet();
			keys = new Hashtable();
			try
			{
				connection.Open();
				DbConnection schemaConnection = connection.DbConnection as DbConnection;
				if (schemaConnection == null)
					throw new Exception(Consts.CustomImportNotSupported);

				foreach (DataRow row in schemaConnection.GetSchema("Tables").Rows)
				{
					string name = (string)row["TABLE_NAME"];
					if (IsKindIncluded(Convert.ToString(row["TABLE_TYPE"], CultureInfo.InvariantCulture), name))
						internalDataSet.Tables.Add(ReadTable(connection, name));
				}
				if (internalDataSet.Tables.Count == 0)
					throw new Exception(Consts.NoDbTablesError);

				ReadForeignKeys(schemaConnection.GetSchema("ForeignKeys"));
			}
			finally
			{
				connection.Close();
			}
		}

		/// <summary>
		/// Whether a database object of this kind (the provider's TABLE_TYPE) is asked for;
		/// system tables never are.
		/// </summary>
		private bool IsKindIncluded(string kind, string name)
		{
			kind = kind.ToUpper(CultureInfo.InvariantCulture);
			if (kind.IndexOf("SYSTEM") != -1 || name.StartsWith("sqlite_", StringComparison.OrdinalIgnoreCase))
				return false;
			if (kind == "VIEW")
				return includeViews;
			if (kind == "ALIAS" || kind == "SYNONYM")
				return includeAliases;
			return includeTables;
		}

		/// <summary>The table's columns and primary key, read from the schema of a query on the table.</summary>
		private static DataTable ReadTable(Connection connection, string name)
		{
			IDbCommand command = connection.CreateCommand("SELECT * FROM " + connection.QuoteName(name));
			DataTable columns;
			using (IDataReader reader = command.ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.KeyInfo))
				columns = reader.GetSchemaTable();

			DataTable table = new DataTable(name);
			ArrayList primaryKey = new ArrayList();
			foreach (DataRow columnRow in columns.Rows)
			{
				DataColumn column = new DataColumn((string)columnRow["ColumnName"], (Type)columnRow["DataType"]);
				column.AllowDBNull = ReadBool(columnRow, "AllowDBNull", true);
				column.AutoIncrement = ReadBool(columnRow, "IsAutoIncrement", false);
				column.ReadOnly = ReadBool(columnRow, "IsReadOnly", false);
				if (column.DataType == typeof(string) && columnRow["ColumnSize"] != DBNull.Value && Convert.ToInt32(columnRow["ColumnSize"]) > 0)
					column.MaxLength = Convert.ToInt32(columnRow["ColumnSize"]);
				if (columns.Columns.Contains("ProviderType") && columnRow["ProviderType"] != DBNull.Value)
					column.ExtendedProperties[ProviderTypeProperty] = Convert.ToInt32(columnRow["ProviderType"]);
				table.Columns.Add(column);
				if (ReadBool(columnRow, "IsKey", false))
					primaryKey.Add(column);
			}
			table.PrimaryKey = (DataColumn[])primaryKey.ToArray(typeof(DataColumn));
			return table;
		}

		/// <summary>
		/// Gathers the rows of the provider's foreign key list into keys by name, in column order:
		/// the OLE DB names (PK_/FK_TABLE_NAME, PK_/FK_COLUMN_NAME, FK_NAME) or the FKEY_TO/FKEY_FROM
		/// names that other providers use.
		/// </summary>
		private void ReadForeignKeys(DataTable foreignKeys)
		{
			foreach (DataRow row in foreignKeys.Rows)
			{
				string name = ReadString(row, "FK_NAME", "CONSTRAINT_NAME");
				string parentColumn = ReadString(row, "PK_COLUMN_NAME", "FKEY_TO_COLUMN");
				string childColumn = ReadString(row, "FK_COLUMN_NAME", "FKEY_FROM_COLUMN");
				if (name == null || parentColumn == null || childColumn == null)
					continue;
				C1ForeignKey key = (C1ForeignKey)keys[name];
				if (key == null)
				{
					key = new C1ForeignKey(ReadString(row, "PK_TABLE_NAME", "FKEY_TO_TABLE"), ReadString(row, "FK_TABLE_NAME", "TABLE_NAME"));
					keys[name] = key;
				}
				key.ParentKeys.Add(parentColumn);
				key.ChildKeys.Add(childColumn);
			}
		}

		private static string ReadString(DataRow row, string name, string otherName)
		{
			if (!row.Table.Columns.Contains(name))
				name = otherName;
			if (!row.Table.Columns.Contains(name) || row[name] == DBNull.Value)
				return null;
			return Convert.ToString(row[name], CultureInfo.InvariantCulture);
		}

		private static bool ReadBool(DataRow row, string name, bool defaultValue)
		{
			if (!row.Table.Columns.Contains(name) || row[name] == DBNull.Value)
				return defaultValue;
			return Convert.ToBoolean(row[name], CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// The columns the select command of an SQL-based table returns (a schema table: one row
		/// per column, ColumnName, DataType...), or null when the table has no connection or
		/// command. A null connection means the table's own.
		/// </summary>
		internal static DataTable GetDataTableSchema(DbTable table, Connection connection, CommandTypeEnum commandType)
		{
			if (connection == null)
				connection = table.Connection;
			if (connection == null || table.SelectCommandText == null || table.SelectCommandText.Length == 0)
				return null;
			try
			{
				connection.Open();
				IDbCommand command = connection.CreateCommand(table.SelectCommandText);
				command.CommandType = commandType == CommandTypeEnum.StoredProcedure ? CommandType.StoredProcedure : CommandType.Text;
				using (IDataReader reader = command.ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.KeyInfo))
					return reader.GetSchemaTable();
			}
			finally
			{
				connection.Close();
			}
		}

		/// <summary>Sets the field's name, type and settings from the column.</summary>
		internal static void AssignFieldProperties(DbTableField field, DataColumn column)
		{
			bool primaryKey = column.Table != null && Array.IndexOf(column.Table.PrimaryKey, column) != -1;
			object providerType = column.ExtendedProperties[ProviderTypeProperty];
			AssignFieldProperties(field, column.ColumnName, column.DataType, column.AllowDBNull, primaryKey,
				column.AutoIncrement, column.ReadOnly, column.MaxLength, providerType == null ? -1 : (int)providerType);
		}

		/// <summary>Sets the field's name, type and settings from a row of a schema table that describes a column.</summary>
		internal static void AssignFieldProperties(DbTableField field, DataRow columnRow)
		{
			int size = columnRow.Table.Columns.Contains("ColumnSize") && columnRow["ColumnSize"] != DBNull.Value ? Convert.ToInt32(columnRow["ColumnSize"]) : -1;
			int providerType = columnRow.Table.Columns.Contains("ProviderType") && columnRow["ProviderType"] != DBNull.Value ? Convert.ToInt32(columnRow["ProviderType"]) : -1;
			Type type = (Type)columnRow["DataType"];
			AssignFieldProperties(field, (string)columnRow["ColumnName"], type, ReadBool(columnRow, "AllowDBNull", true),
				ReadBool(columnRow, "IsKey", false), ReadBool(columnRow, "IsAutoIncrement", false), ReadBool(columnRow, "IsReadOnly", false),
				type == typeof(string) ? size : -1, providerType);
		}

		private static void AssignFieldProperties(DbTableField field, string name, Type type, bool allowDbNull, bool primaryKey,
			bool autoIncrement, bool readOnly, int maxLength, int providerType)
		{
			field.Name = field.Table == null ? name : Schema.GetUniqueName(field.Table.Fields, name + "_", name, field);
			field.DbFieldName = name;
			field.Type = type;
			field.NativeDbType = providerType;
			field.PrimaryKey = primaryKey;
			field.AllowDbNull = allowDbNull;
			if (autoIncrement)
				field.AutoIncrement = AutoIncrementEnum.Server;
			field.DataSourceReadOnly = readOnly && !autoIncrement;
			if (maxLength > 0)
				field.MaxLength = maxLength;
		}
	}
}
