using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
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

		/// <summary>Connects with the connection string and reads the structure of the database.</summary>
		internal void Open(string connectionString)
		{
			throw new NotImplementedException();
		}

		/// <summary>The columns the select command of an SQL-based table returns, or null.</summary>
		internal static DataTable GetDataTableSchema(DbTable table, Connection connection, CommandTypeEnum commandType)
		{
			throw new NotImplementedException();
		}

		/// <summary>Sets the field's name, type and settings from the column.</summary>
		internal static void AssignFieldProperties(DbTableField field, DataColumn column)
		{
			throw new NotImplementedException();
		}

		/// <summary>Sets the field's name, type and settings from a row of a schema table that describes a column.</summary>
		internal static void AssignFieldProperties(DbTableField field, DataRow columnRow)
		{
			throw new NotImplementedException();
		}
	}
}
