using System;
using System.Collections;
using System.Data;
using System.Reflection;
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
		private IDbConnection dbConnection;
		private IDbTransaction transaction;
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

		/// <summary>The SQL dialect of the database: name quoting, syntax, the identity select. A dialect set here belongs to the connection.</summary>
		public SqlDialectInfo SqlDialectInfo
		{
			get { return sqlDialectInfo; }
			set
			{
				sqlDialectInfo = value;
				sqlDialectInfo.AfterDeserialize(this);
			}
		}

		/// <summary>The .NET data provider a connection of type Custom goes through. A provider set here belongs to the connection.</summary>
		public CustomProviderInfo CustomProviderInfo
		{
			get { return customProviderInfo; }
			set
			{
				customProviderInfo = value;
				customProviderInfo.Connection = this;
			}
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

		/// <summary>The provider's connection while the connection is open; null before the first Open.</summary>
		internal IDbConnection DbConnection
		{
			get { return dbConnection; }
		}

		/// <summary>The transaction begun on the connection, or null.</summary>
		internal IDbTransaction Transaction
		{
			get { return transaction; }
		}

		/// <summary>Opens the connection through the provider its ConnectionType names, with the settings it has now.</summary>
		internal void Open()
		{
			if (dbConnection == null || dbConnection.State != ConnectionState.Open)
			{
				dbConnection = CreateDbConnection();
				dbConnection.Open();
			}
		}

		internal void Close()
		{
			if (dbConnection != null)
				dbConnection.Close();
			transaction = null;
			isHoldTransaction = false;
		}

		internal void BeginTransaction()
		{
			transaction = dbConnection.BeginTransaction();
			isHoldTransaction = true;
		}

		internal void CommitTransaction()
		{
			IDbTransaction done = transaction;
			transaction = null;
			isHoldTransaction = false;
			done.Commit();
		}

		internal void RollbackTransaction()
		{
			IDbTransaction done = transaction;
			transaction = null;
			isHoldTransaction = false;
			done.Rollback();
		}

		/// <summary>
		/// Makes the provider's connection: OleDb and SqlClient from System.Data; Custom from the
		/// assembly and type CustomProviderInfo names.
		/// </summary>
		private IDbConnection CreateDbConnection()
		{
			IDbConnection connection;
			switch (connectionType)
			{
				case ConnectionType.OleDb:
					connection = new System.Data.OleDb.OleDbConnection();
					break;
				case ConnectionType.SqlClient:
					connection = new System.Data.SqlClient.SqlConnection();
					break;
				case ConnectionType.Custom:
					Assembly assembly = Assembly.Load(customProviderInfo.AssemblyName);
					connection = (IDbConnection)Activator.CreateInstance(assembly.GetType(customProviderInfo.ConnectionTypeName, true));
					break;
				default:
					throw new InvalidOperationException(Consts.SC_ERR_NO_CONN_TYPE);
			}
			connection.ConnectionString = connectionString;
			return connection;
		}

		/// <summary>A command on the open connection, inside its transaction if one is held.</summary>
		internal IDbCommand CreateCommand(string commandText)
		{
			IDbCommand command = dbConnection.CreateCommand();
			command.CommandText = commandText;
			command.Transaction = transaction;
			return command;
		}

		/// <summary>A command on the open connection with the values as its parameters, numbered from 1.</summary>
		internal IDbCommand CreateCommand(string commandText, ArrayList values)
		{
			IDbCommand command = CreateCommand(commandText);
			for (int i = 0; i < values.Count; i++)
				AddParameter(command, i + 1, "", values[i]);
			return command;
		}

		/// <summary>
		/// The marker of parameter number (counted from 1) in SQL text: "?" for OleDb, "@p"
		/// and the number for SqlClient, SqlParameterNameFormat for a custom provider.
		/// </summary>
		internal string GetParameterMarker(int number, string name)
		{
			switch (connectionType)
			{
				case ConnectionType.SqlClient:
					return "@p" + number.ToString(CultureInfo.InvariantCulture);
				case ConnectionType.Custom:
					return string.Format(CultureInfo.InvariantCulture, customProviderInfo.SqlParameterNameFormat, number, name);
				default:
					return "?";
			}
		}

		/// <summary>Adds the value to the command as parameter number (counted from 1).</summary>
		internal void AddParameter(IDbCommand command, int number, string name, object value)
		{
			IDbDataParameter parameter = command.CreateParameter();
			if (connectionType == ConnectionType.SqlClient)
				parameter.ParameterName = GetParameterMarker(number, name);
			else if (connectionType == ConnectionType.Custom)
				parameter.ParameterName = string.Format(CultureInfo.InvariantCulture, customProviderInfo.ParameterNameFormat, number, name);
			parameter.Value = value == null ? DBNull.Value : value;
			command.Parameters.Add(parameter);
		}

		/// <summary>
		/// The name quoted as the SQL dialect says: always where AlwaysEscapeNames is set,
		/// otherwise only a name that is not a plain identifier.
		/// </summary>
		internal string QuoteName(string name)
		{
			bool plain = name.Length != 0 && !char.IsDigit(name[0]);
			foreach (char c in name)
			{
				if (!char.IsLetterOrDigit(c) && c != '_')
					plain = false;
			}
			if (plain && !sqlDialectInfo.AlwaysEscapeNames)
				return name;
			return sqlDialectInfo.LeftNameQuotationMark + name + sqlDialectInfo.RightNameQuotationMark;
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
	}
}
