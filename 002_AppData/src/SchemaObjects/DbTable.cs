using System;
using System.Data;
using System.Xml;
using System.Xml.Serialization;
using C1.Util.Localization;
using System.Drawing.Design;
using System.ComponentModel;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// Represents a database table used as schema data among other data such as composite tables.
	/// </summary>
	[Serializable]
	public class DbTable : SimpleTable
	{
		private Connection _connection;
		private IDbDataAdapter _dataAdapter;
		
		private string _dbTableName = "";
		private string _connectionName = "";
		private DataModeEnum _tableDataMode = DataModeEnum.Bound;

		private string _selectCommandText = "";
		private CommandTypeEnum _selectCommandType = CommandTypeEnum.Text;
		
		/// <summary>
		/// Creates a DbTable object.
		/// </summary>
		/// <param name="schema">The Schema object to which the table is added.</param>
		/// <param name="userObjPrototype">The prototype of user objects.</param>
		public DbTable(Schema schema, C1DataRow userObjPrototype)
			: base(schema, userObjPrototype)
		{}
		
		/// <summary>
		/// Creates a DbTable object.
		/// </summary>
		/// <param name="schema">The Schema object to which the table is added.</param>
		public DbTable(Schema schema) : base(schema)
		{}

		/// <summary>
		/// Creates a DbTable object.
		/// </summary>
		public DbTable()
		{}

		// implements xml ISerializable
		internal protected override void AfterDeserialize(Schema schema)
		{			
			base.AfterDeserialize(schema);
			// The connection can only be resolved after base.AfterDeserialize has set OwnerSchema.
			// An unknown or empty name leaves _connection as it was.
			if (OwnerSchema != null && OwnerSchema.Connections.IndexOf(_connectionName) != -1)
				_connection = OwnerSchema.Connections[_connectionName];
		}

		/// <summary>
		/// Gets or sets the Connection object used for the table.
		/// </summary>
		[R("DbTable.Connection", "Gets or sets the Connection object used for the table."), S("Data")]
		[Editor(typeof(App.Data.Designer.ConnectionEditor), typeof(UITypeEditor)), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Connection Connection
		{
			get
			{
				return _connection; 
			}
			set
			{
				_connection = value;
				// Notifies the Schema the table belongs to, which is the same object as
				// OwnerSchema.
				SchemaManager.OnSchemaChange(Schema);
			}
		}

		/// <summary>
		/// Gets or sets the Connection that is used by the table.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false), XmlAttribute]
		public string ConnectionName
		{
			get
			{
				// The getter reports the live connection's name, not the stored _connectionName,
				// so the saved value follows the Connection property. Before the connection is
				// resolved the getter returns an empty string.
				return (_connection != null) ? _connection.Name : "";
			}
			set
			{
				// Only stored for AfterDeserialize to resolve later; it raises no schema change.
				_connectionName = value;
			}
		}

		/// <summary>
		/// Gets or sets the name of a database table on which the table is based.
		/// </summary>
		[XmlAttribute, R("DbTable.DbTableName", "Gets or sets the name of a database table on which the table is based."), S("Data")]
		[Editor(typeof(App.Data.Designer.DBTableNameEditor), typeof(UITypeEditor))]
		public string DbTableName
		{
			get
			{
				return _dbTableName; 
			}
			set
			{
				_dbTableName = value;
				SchemaManager.OnSchemaChange(Schema);
			}
		}

		/// <summary>
		/// Gets or sets the table data mode.
		/// </summary>
		[XmlAttribute, DefaultValue(DataModeEnum.Bound), R("DbTable.DataMode", "Gets or sets the table data mode."), S("Data")]
		public DataModeEnum DataMode
		{
			get
			{
				return _tableDataMode; 
			}
			set
			{
				_tableDataMode = value;
				SchemaManager.OnSchemaChange(Schema);
			}
		}

		/// <summary>
		/// Gets or sets the command text for fetching data used in DataMode = SqlBased.
		/// </summary>
		[XmlAttribute, DefaultValue(typeof(string), ""), S("Data")]
		[Editor(typeof(App.Data.Design.SelectSqlEditor), typeof(UITypeEditor))]
		[R("DbTable.SelectCommandText", "Gets or sets the command text for fetching data used in DataMode = SqlBased.")]
		public string SelectCommandText
		{
			get
			{
				return _selectCommandText; 
			}
			set
			{
				_selectCommandText = value;
				SchemaManager.OnSchemaChange(Schema);
			}
		}

		/// <summary>
		/// Gets or sets how to interpret SelectCommandText in DataMode = SqlBased.
		/// </summary>
		[XmlAttribute, DefaultValue(CommandTypeEnum.Text), R("DbTable.SelectCommandType", "How to interpret SelectCommandText in DataMode = SqlBased."), S("Data")]
		public CommandTypeEnum SelectCommandType
		{
			get 
			{
				return _selectCommandType; 
			}
			set 
			{
				_selectCommandType = value;
				SchemaManager.OnSchemaChange(Schema);
			}
		}	

		/// <summary>
		/// Gets or sets the data adapter used to write changes to the database if the table is not Connection-based.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public IDbDataAdapter DataAdapter
		{
			get 
			{
				return _dataAdapter; 
			}
			set 
			{
				// Unlike the other setters here, this one raises no schema change notification.
				_dataAdapter = value; 
			}
		}
	}
}
