using System.ComponentModel;
using System.Data;
using System.Xml;
using System.Xml.Serialization;
using System.Data.Common;
using System.Resources;
using App.Data;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// Provides information required to connect to a custom .NET data provider.
	/// </summary>
	[TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public class CustomProviderInfo
	{
		/// <summary>
		/// Null when built through the parameterless constructor; ConnectionSchema then yields
		/// null, and every setter passes that null on to SchemaManager.Modify.
		/// </summary>
		private Connection _connection;
		private string _assemblyName = "";
		private string _connectionTypeName = "";
		private string _commandTypeName = "";
		private string _parameterTypeName = "";
		private string _nativeTypeTypeName = "";
		private string _dataAdapterTypeName = "";
		private string _parameterNativeTypeProperty = "";
		/// <summary>
		/// Default "?" writes the same positional marker for every parameter; the format may also
		/// use {0} (parameter number) and {1} (name).
		/// </summary>
		private string _sqlParameterNameFormat = "?";
		/// <summary>
		/// Default "Param{0}" puts the parameter number into ParameterName, so the third parameter
		/// becomes "Param3" if numbering starts at 1.
		/// </summary>
		private string _parameterNameFormat = "Param{0}";

		/// <summary>
		/// Creates an instance of the CustomProviderInfo class.
		/// </summary>
		public CustomProviderInfo() {}

		/// <summary>
		/// Creates an instance of the CustomProviderInfo class.
		/// and sets the Connection property.
		/// </summary>
		public CustomProviderInfo(Connection connection)
		{
			_connection = connection;
		}

		/// <summary>
		/// Resolved on each read rather than cached, so a Connection swapped later is picked up by
		/// the next setter call.
		/// </summary>
		internal Schema ConnectionSchema
		{
			get {return _connection == null ? null : _connection.Schema;}
		}

		/// <summary>
		/// Setting this does not call SchemaManager.Modify; only the public string properties mark
		/// the schema changed.
		/// </summary>
		internal Connection Connection
		{
			get {return _connection;}
			set {_connection = value;}
		}

		/// <summary>
		/// Gets or sets the name of the assembly implementing the .NET data provider.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.AssemblyName", "Gets or sets the name of the assembly implementing the .NET data provider.")]
		[XmlAttribute]
		[DefaultValue("")]
		public string AssemblyName
		{
			get {return _assemblyName;}
			set
			{
				// Null is stored as given; only the field initializers guarantee "" for values
				// never set.
				_assemblyName  = value;
				// Every setter marks the owning schema as changed, including when the new value
				// equals the old one.
				SchemaManager.Modify(ConnectionSchema);
			}
		}


		/// <summary>
		/// Gets or sets the full name of the type implementing the IDbConnection interface.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.ConnectionTypeName", "Gets or sets the full name of the type implementing the IDbConnection interface.")]
		[XmlAttribute]
		[DefaultValue("")]
		public string ConnectionTypeName
		{
			get {return _connectionTypeName;}
			set
			{
				_connectionTypeName  = value;
				SchemaManager.Modify(ConnectionSchema);
			}
		}


		/// <summary>
		/// Gets or sets the full name of the type implementing the IDbCommand interface.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.CommandTypeName", "Gets or sets the full name of the type implementing the IDbCommand interface.")]
		[XmlAttribute]
		[DefaultValue("")]
		public string CommandTypeName
		{
			get {return _commandTypeName;}
			set
			{
				_commandTypeName  = value;
				SchemaManager.Modify(ConnectionSchema);
			}
		}


		/// <summary>
		/// Gets or sets the full name of the type implementing the IDbDataParameter interface.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.ParameterTypeName", "Gets or sets the full name of the type implementing the IDbDataParameter interface.")]
		[XmlAttribute]
		[DefaultValue("")]
		public string ParameterTypeName
		{
			get {return _parameterTypeName;}
			set
			{
				_parameterTypeName  = value;
				SchemaManager.Modify(ConnectionSchema);
			}
		}


		/// <summary>
		/// Gets or sets the full type name of the native database type enumeration.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.NativeTypeTypeName", "Gets or sets the full type name of the native database type enumeration.")]
		[XmlAttribute]
		[DefaultValue("")]
		public string NativeTypeTypeName
		{
			get {return _nativeTypeTypeName;}
			set
			{
				_nativeTypeTypeName  = value;
				SchemaManager.Modify(ConnectionSchema);
			}
		}


		/// <summary>
		/// Gets or sets the full name of the type implementing the IDbDataAdapter interface.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.DataAdapterTypeName", "Gets or sets the full name of the type implementing the IDbDataAdapter interface.")]
		[XmlAttribute]
		[DefaultValue("")]
		public string DataAdapterTypeName
		{
			get {return _dataAdapterTypeName;}
			set
			{
				_dataAdapterTypeName  = value;
				SchemaManager.Modify(ConnectionSchema);
			}
		}


		/// <summary>
		/// Gets or sets the name of the property of the parameter class
		/// specifying parameter native data type.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.ParameterNativeTypeProperty", "Gets or sets the name of the property of the parameter class specifying parameter native data type.")]
		[XmlAttribute]
		[DefaultValue("")]
		public string ParameterNativeTypeProperty
		{
			get {return _parameterNativeTypeProperty;}
			set
			{
				_parameterNativeTypeProperty  = value;
				SchemaManager.Modify(ConnectionSchema);
			}
		}


		/// <summary>
		/// Gets or sets a format string used to generate
		/// parameter names in SQL statements from
		/// parameter number {0} and name {1}.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.SqlParameterNameFormat", "Gets or sets a format string used to generate parameter names in SQL statements from parameter number {0} and name {1}.")]
		[XmlAttribute]
		[DefaultValue("?")]
		public string SqlParameterNameFormat
		{
			get {return _sqlParameterNameFormat;}
			set
			{
				_sqlParameterNameFormat  = value;
				SchemaManager.Modify(ConnectionSchema);
			}
		}


		/// <summary>
		/// Gets or sets a format string used to generate
		/// the value of parameter.ParameterName
		/// from parameter number {1} and name {2}.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CustomProviderInfo.ParameterNameFormat", "Gets or sets a format string used to generate the value of parameter.ParameterName from parameter number {1} and name {2}.")]
		[XmlAttribute]
		[DefaultValue("Param{0}")]
		public string ParameterNameFormat
		{
			get {return _parameterNameFormat;}
			set
			{
				_parameterNameFormat  = value;
				SchemaManager.Modify(ConnectionSchema);
			}
		}
	}
}
