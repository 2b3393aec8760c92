using System;
using System.Collections;
using System.Globalization;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// A database connection of a schema: the provider it goes through and its connection string.
	/// </summary>
	public class Connection
	{
		private Schema schema;
		private string name = "";
		private string connectionString = "";
		private ConnectionType connectionType = ConnectionType.None;
		private bool isHoldTransaction;
		private SqlDialectInfo sqlDialectInfo;
		private CustomProviderInfo customProviderInfo;

		public Connection()
		{
			sqlDialectInfo = new SqlDialectInfo(this);
			customProviderInfo = new CustomProviderInfo(this);
		}

		public Connection(Schema schema) : this()
		{
			this.schema = schema;
		}

		/// <summary>The SQL dialect of the database: name quoting, syntax, the identity select.</summary>
		public SqlDialectInfo SqlDialectInfo
		{
			get { return sqlDialectInfo; }
			set { sqlDialectInfo = value; }
		}

		/// <summary>The .NET data provider a connection of type Custom goes through.</summary>
		public CustomProviderInfo CustomProviderInfo
		{
			get { return customProviderInfo; }
			set { customProviderInfo = value; }
		}

		/// <summary>After loading: the connection joins its schema, and its dialect and provider join it.</summary>
		internal void AfterDeserialize(Schema schema)
		{
			this.schema = schema;
			sqlDialectInfo.AfterDeserialize(this);
			customProviderInfo.Connection = this;
		}

		public string Name
		{
			get { return name; }
			set
			{
				name = value;
				SchemaManager.SetModified(schema);
			}
		}

		public string ConnectionString
		{
			get { return connectionString; }
			set
			{
				connectionString = value;
				SchemaManager.SetModified(schema);
			}
		}

		public ConnectionType ConnectionType
		{
			get { return connectionType; }
			set
			{
				connectionType = value;
				SchemaManager.SetModified(schema);
			}
		}

		internal Schema Schema
		{
			get { return schema; }
			set { schema = value; }
		}

		/// <summary>Whether a transaction begun on the connection is open.</summary>
		internal bool IsHoldTransaction
		{
			get { return isHoldTransaction; }
		}

		internal void Open()
		{
			throw new NotImplementedException();
		}

		internal void Close()
		{
			throw new NotImplementedException();
		}

		internal void BeginTransaction()
		{
			throw new NotImplementedException();
		}

		internal void CommitTransaction()
		{
			throw new NotImplementedException();
		}

		internal void RollbackTransaction()
		{
			throw new NotImplementedException();
		}

		public override string ToString()
		{
			return name;
		}
	}

	/// <summary>
	/// The connections of a schema, found by name (compared without regard to case).
	/// </summary>
	public class ConnectionCollection : CollectionBase
	{
		private Schema schema;

		public ConnectionCollection(Schema schema)
		{
			this.schema = schema;
		}

		public Connection this[int index]
		{
			get { return (Connection)List[index]; }
		}

		public Connection this[string name]
		{
			get
			{
				int i = IndexOf(name);
				return i == -1 ? null : this[i];
			}
		}

		public int IndexOf(string name)
		{
			for (int i = 0; i < Count; i++)
			{
				if (string.Compare(this[i].Name, name, true, CultureInfo.InvariantCulture) == 0)
					return i;
			}
			return -1;
		}

		public int Add(Connection connection)
		{
			if (schema != null)
				connection.Schema = schema;
			return List.Add(connection);
		}

		public void Remove(Connection connection)
		{
			List.Remove(connection);
		}
	}
}
