/*
 * Holds per-connection SQL dialect settings and the type tables used to map .NET, OLE DB and
 * DbType field types onto one another. Each SqlDialectInfo setter stores its value, marks the
 * object as changed by the user, and calls SchemaManager.OnDatabaseChanged with the owning schema.
 * The changed flag is saved through ChangedByUserPersist and applied again in AfterDeserialize, so
 * a deserialized object needs that call before its flag is correct. FieldTypes builds two static
 * tables in its static constructor, one keyed by .NET Type and one keyed by OleDbType. All lookups
 * are linear scans in which the first matching entry wins, and each has a fixed fallback value
 * when nothing matches.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// Child object of the App.Data.Connection object. This class contains information
	/// about the SQL dialect used by the specified connection.
	/// </summary>
	[TypeConverterAttribute(typeof(System.ComponentModel.ExpandableObjectConverter))]
	public class SqlDialectInfo
	{
		/// <summary>
		/// Null when no connection is attached; the setters still pass this value to
		/// SchemaManager.OnDatabaseChanged in that case.
		/// </summary>
		internal Schema OwnerSchema
		{
			get
			{
				if (m_Connection == null) return null;
				return m_Connection.Schema;
			}
		}

		private bool m_AddAsToTableAlias = false;
		private bool m_DefaultInInsertValues = false;
		private SqlSyntaxEnum m_Syntax = SqlSyntaxEnum.SQL2;
		private SqlQuoteEnum m_NameQuote = SqlQuoteEnum.Brackets;
		private Connection m_Connection;
		private bool m_AlwaysEscape = false;
		/// <summary>
		/// Live changed flag, set to true by every public setter and cleared only by
		/// ResetToDefaults or by the IsChanged setter.
		/// </summary>
		private bool m_ChangedByUser = false;
		/// <summary>
		/// Holds only the value read during deserialization; AfterDeserialize copies it into
		/// m_ChangedByUser.
		/// </summary>
		private bool _changedByUserPersist;
		private string m_LastIdfySelect = "";

		/// <summary>
		/// Initializes a new instance of the SqlDialectInfo class.
		/// </summary>
		public SqlDialectInfo()
		{

		}

		/// <summary>
		/// Initializes a new instance of the SqlDialectInfo class with the specified connection.
		/// </summary>
		/// <param name="connection">Connection object to which the instance refers.</param>
		public SqlDialectInfo(Connection connection)
		{
			// The parameterless constructor leaves the connection null until AfterDeserialize
			// assigns one.
			m_Connection = connection;
		}

		/// <summary>
		/// Refreshes the object after its deserialization and sets is parent Connection object
		/// to the specified value.
		/// </summary>
		/// <param name="connection">Connection object to which the instance refers.</param>
		protected internal void AfterDeserialize(Connection connection)
		{
			m_Connection = connection;
			// The serializer writes the persisted value into _changedByUserPersist, so the live
			// flag stays false until this line copies it across.
			m_ChangedByUser = _changedByUserPersist;
		}

		internal void ResetToDefaults()
		{
			// Writes the fields directly instead of using the setters, so no change notification
			// is raised and the changed flag ends up false.
			m_ChangedByUser = false;
			m_Syntax = SqlSyntaxEnum.SQL2;
			m_NameQuote = SqlQuoteEnum.Brackets;
			m_AddAsToTableAlias = false;
			m_DefaultInInsertValues = false;
			m_LastIdfySelect = "";
		}

		/// <summary>
		/// Gets the Connection object to which this object belongs.
		/// </summary>
		[Browsable(false), C1.Util.Localization.C1Category("Schema"), C1.Util.Localization.C1Description("SqlDialectInfo.Connection", "Gets the Connection object to which this object belongs.")]
		public Connection Connection
		{
			get
			{
				return m_Connection;
			}
		}

		/// <summary>
		/// Lets internal code read or overwrite the flag without raising a change notification.
		/// </summary>
		internal bool IsChanged
		{
			get
			{
				return m_ChangedByUser;
			}
			set
			{
				m_ChangedByUser = value;
			}
		}

		/// <exclude/>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public bool ChangedByUserPersist
		{
			get
			{
				// The getter reads the live flag but the setter writes the staging field, so a
				// value read right after it is set reflects m_ChangedByUser, not the value just
				// assigned.
				return m_ChangedByUser;
			}
			set
			{
				_changedByUserPersist = value;
			}
		}

		/// <summary>
		/// Gets or sets one of the SqlSyntaxEnum values specifying the SQL dialect syntax.
		/// </summary>
		[XmlAttribute(), DefaultValue(SqlSyntaxEnum.SQL2), C1.Util.Localization.C1Category("Data"), C1.Util.Localization.C1Description("SqlDialectInfo.Syntax", "Gets or sets one of the SqlSyntaxEnum values specifying the SQL dialect syntax.")]
		public SqlSyntaxEnum Syntax
		{
			get
			{
				return m_Syntax;
			}
			set
			{
				// Each dialect setter follows the same order: store the value, mark it as changed
				// by the user, then notify the schema manager so dependent objects can react to
				// the new dialect.
				m_Syntax = value;
				m_ChangedByUser = true;
				SchemaManager.OnDatabaseChanged(OwnerSchema);
			}
		}

		/// <summary>
		/// Gets or sets one of the SqlQuoteEnum values specifying the quotation rule for names.
		/// </summary>
		[XmlAttribute(), DefaultValue(SqlQuoteEnum.Brackets), C1.Util.Localization.C1Category("Data"), C1.Util.Localization.C1Description("SqlDialectInfo.NameQuote", "Gets or sets one of the SqlQuoteEnum values specifying the quotation rule for names.")]
		public SqlQuoteEnum NameQuote
		{
			get
			{
				return m_NameQuote;
			}
			set
			{
				m_NameQuote = value;
				m_ChangedByUser = true;
				SchemaManager.OnDatabaseChanged(OwnerSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to add "AS" between table name and table alias.
		/// </summary>
		[XmlAttribute(), DefaultValue(false), C1.Util.Localization.C1Category("Data"), C1.Util.Localization.C1Description("SqlDialectInfo.AddAsToTableAlias", "Gets or sets a value indicating whether to add \"AS\" between table name and table alias.")]
		public bool AddAsToTableAlias
		{
			get
			{
				return m_AddAsToTableAlias;
			}
			set
			{
				m_AddAsToTableAlias = value;
				m_ChangedByUser = true;
				SchemaManager.OnDatabaseChanged(OwnerSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether DEFAULT keyword is supported in the VALUES() list
		/// in INSERT statement.
		/// </summary>
		[XmlAttribute(), DefaultValue(false), C1.Util.Localization.C1Category("Data"), C1.Util.Localization.C1Description("SqlDialectInfo.DefaultInInsertValues", "Gets or sets a value indicating whether DEFAULT keyword is supported in the VALUES() list in INSERT statement.")]
		public bool DefaultInInsertValues
		{
			get
			{
				return m_DefaultInInsertValues;
			}
			set
			{
				m_DefaultInInsertValues = value;
				m_ChangedByUser = true;
				SchemaManager.OnDatabaseChanged(OwnerSchema);
			}
		}

		/// <summary>
		/// Gets or sets a string representing the SELECT command returning the last assigned identity (autoincrement)
		/// value in the current database connection.
		/// </summary>
		[XmlAttribute(), DefaultValue(""), C1.Util.Localization.C1Category("Data"), C1.Util.Localization.C1Description("SqlDialectInfo.IdentityColumnLastValueSelect", "Gets or sets a string representing the SELECT command returning the last assigned identity (autoincrement) value in the current database connection.")]
		public string IdentityColumnLastValueSelect
		{
			get
			{
				return m_LastIdfySelect;
			}
			set
			{
				m_LastIdfySelect = value;
				m_ChangedByUser = true;
				SchemaManager.OnDatabaseChanged(OwnerSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether every table and column name must be quoted
		/// to avoid collision with reserved keywords.
		/// </summary>
		[DefaultValue(false), C1.Util.Localization.C1Category("Data"), C1.Util.Localization.C1Description("SqlDialectInfo.AlwaysEscapeNames", "Gets or sets a value indicating whether every table and column name must be quoted to avoid collision with reserved keywords.")]
		public bool AlwaysEscapeNames
		{
			get
			{
				return m_AlwaysEscape;
			}
			set
			{
				m_AlwaysEscape = value;
				m_ChangedByUser = true;
				SchemaManager.OnDatabaseChanged(OwnerSchema);
			}
		}

		/// <exclude/>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string LeftNameQuotationMark
		{
			get
			{
				// Brackets are the only style whose left and right marks differ, "[" and "]"; None
				// and any unknown value give an empty string, so names are then emitted unquoted.
				switch (m_NameQuote)
				{
					case SqlQuoteEnum.Brackets:
						return "[";
					case SqlQuoteEnum.DoubleQuote:
						return "\"";
					case SqlQuoteEnum.SingleQuote:
						return "'";
					case SqlQuoteEnum.None:
					default: 
						return "";
				}
			}
		}

		/// <exclude/>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string RightNameQuotationMark
		{
			get
			{
				switch (m_NameQuote)
				{
					case SqlQuoteEnum.Brackets:
						return "]";
					case SqlQuoteEnum.DoubleQuote:
						return "\"";
					case SqlQuoteEnum.SingleQuote:
						return "'";
					case SqlQuoteEnum.None:
					default: 
						return "";
				}
			}
		}
	}

	/// <summary>
	/// Represents a collection of field types for specific connection type.
	/// </summary>
	public class FieldTypes
	{
		/// <summary>
		/// Key is a Type in the .NET table and a boxed OleDbType in the OLE DB table; Name is the
		/// text that name lookups compare against.
		/// </summary>
		internal class FieldTypeEntry
		{
			internal object Key;
			internal string Name = "";
			internal Type StdType;
			internal OleDbType OleDbType;

			internal FieldTypeEntry(object type, string name, Type stdType, OleDbType oledbType)
			{
				Key = type;
				Name = name;
				StdType = stdType;
				OleDbType = oledbType;
			}
		}

		/// <summary>
		/// Entries in insertion order; indexes into this list are the positions returned by
		/// GetIndexOf and IndexOfTypeName.
		/// </summary>
		private ArrayList m_Types = new ArrayList();

		private static readonly FieldTypes m_DotNetFieldTypes;
		/// <exclude/>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public static FieldTypes DotNetFieldTypes
		{
			get
			{
				return m_DotNetFieldTypes;
			}
		}

		private static readonly FieldTypes m_OleDBFieldTypes;
		/// <exclude/>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public static FieldTypes OleDBFieldTypes
		{
			get
			{
				return m_OleDBFieldTypes;
			}
		}

		static FieldTypes()
		{
			// Both instances must exist before any Add call, because the helpers append directly
			// to these static fields.
			m_DotNetFieldTypes = new FieldTypes();
			m_OleDBFieldTypes = new FieldTypes();

			// .NET table: each CLR type maps to one OleDbType, and the entry's name is Type.Name,
			// such as "Int32" or "Byte[]".
			AddDotNetType(typeof(bool), OleDbType.Boolean);
			AddDotNetType(typeof(byte), OleDbType.UnsignedTinyInt);
			// char maps to UnsignedInt, but the OLE DB table maps UnsignedInt back to uint, so the
			// two tables do not always round-trip; for example, char becomes UnsignedInt and then
			// uint.
			AddDotNetType(typeof(char), OleDbType.UnsignedInt);
			AddDotNetType(typeof(DateTime), OleDbType.Date);
			AddDotNetType(typeof(decimal), OleDbType.Decimal);
			AddDotNetType(typeof(double), OleDbType.Double);
			AddDotNetType(typeof(short), OleDbType.SmallInt);
			AddDotNetType(typeof(int), OleDbType.Integer);
			AddDotNetType(typeof(long), OleDbType.BigInt);
			AddDotNetType(typeof(sbyte), OleDbType.TinyInt);
			AddDotNetType(typeof(float), OleDbType.Single);
			AddDotNetType(typeof(string), OleDbType.BSTR);
			AddDotNetType(typeof(TimeSpan), OleDbType.DBTime);
			AddDotNetType(typeof(ushort), OleDbType.UnsignedSmallInt);
			AddDotNetType(typeof(uint), OleDbType.UnsignedInt);
			AddDotNetType(typeof(ulong), OleDbType.UnsignedBigInt);
			AddDotNetType(typeof(byte[]), OleDbType.Binary);
			AddDotNetType(typeof(Guid), OleDbType.Guid);

			// OLE DB table: several OleDbTypes share a CLR type, such as VarChar, WChar and
			// LongVarChar all mapping to string; entry names come from the enum's ToString.
			AddOleDBType(OleDbType.BigInt, typeof(long));
			AddOleDBType(OleDbType.Binary, typeof(byte[]));
			AddOleDBType(OleDbType.Boolean, typeof(bool));
			AddOleDBType(OleDbType.BSTR, typeof(string));
			AddOleDBType(OleDbType.Char, typeof(string));
			AddOleDBType(OleDbType.Currency, typeof(decimal));
			AddOleDBType(OleDbType.Date, typeof(DateTime));
			AddOleDBType(OleDbType.DBDate, typeof(DateTime));
			AddOleDBType(OleDbType.DBTime, typeof(TimeSpan));
			AddOleDBType(OleDbType.DBTimeStamp, typeof(DateTime));
			AddOleDBType(OleDbType.Decimal, typeof(decimal));
			AddOleDBType(OleDbType.Double, typeof(double));
			AddOleDBType(OleDbType.Filetime, typeof(DateTime));
			AddOleDBType(OleDbType.Guid, typeof(Guid));
			AddOleDBType(OleDbType.Integer, typeof(int));
			AddOleDBType(OleDbType.LongVarBinary, typeof(byte[]));
			AddOleDBType(OleDbType.LongVarChar, typeof(string));
			AddOleDBType(OleDbType.LongVarWChar, typeof(string));
			AddOleDBType(OleDbType.Numeric, typeof(decimal));
			AddOleDBType(OleDbType.PropVariant, typeof(object));
			AddOleDBType(OleDbType.Single, typeof(float));
			AddOleDBType(OleDbType.SmallInt, typeof(short));
			AddOleDBType(OleDbType.TinyInt, typeof(sbyte));
			AddOleDBType(OleDbType.UnsignedBigInt, typeof(ulong));
			AddOleDBType(OleDbType.UnsignedInt, typeof(uint));
			AddOleDBType(OleDbType.UnsignedSmallInt, typeof(ushort));
			AddOleDBType(OleDbType.UnsignedTinyInt, typeof(byte));
			AddOleDBType(OleDbType.VarBinary, typeof(byte[]));
			AddOleDBType(OleDbType.VarChar, typeof(string));
			AddOleDBType(OleDbType.Variant, typeof(object));
			AddOleDBType(OleDbType.VarNumeric, typeof(decimal));
			AddOleDBType(OleDbType.VarWChar, typeof(string));
			AddOleDBType(OleDbType.WChar, typeof(string));
		}

		private static void AddDotNetType(Type type, OleDbType oledbType)
		{
			m_DotNetFieldTypes.m_Types.Add(new FieldTypeEntry(type, type.Name, type, oledbType));
		}

		private static void AddOleDBType(OleDbType oledbType, Type stdType)
		{
			m_OleDBFieldTypes.m_Types.Add(new FieldTypeEntry(oledbType, oledbType.ToString(), stdType, oledbType));
		}

		/// <exclude/>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public int GetIndexOf(object type)
		{
			// Uses Equals on the stored key, so a Type argument can only match the .NET table and
			// an OleDbType argument can only match the OLE DB table; a null argument never
			// matches.
			for (int i = 0; i < Count; i++)
			{
				if (this[i].Key.Equals(type))
				{
					return i;
				}
			}

			// -1 means the key is not in this table.
			return -1;
		}

		internal int IndexOfTypeName(string name)
		{
			for (int i = 0; i < Count; i++)
			{
				// string.Equals is ordinal and case-sensitive, so "int32" does not find the
				// "Int32" entry.
				if (this[i].Name.Equals(name))
				{
					return i;
				}
			}

			return -1;
		}

		/// <exclude/>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public string GetTypeNameAt(int index)
		{
			return this[index].Name;
		}
		
		/// <exclude/>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public int Count
		{
			get
			{
				return m_Types.Count;
			}
		}

		internal object GetTypeObjectByName(string name)
		{
			int index = IndexOfTypeName(name);
			if (index == -1)
			{
				// An unknown name gives typeof(object) in either table, even the OLE DB table,
				// whose keys are OleDbType values.
				return typeof(object);
			}
			else
			{
				return this[index].Key;
			}
		}

		internal string GetTypeNameForObject(object type)
		{
			int index = GetIndexOf(type);
			if (index > -1) 
			{
				return this[index].Name;
			}
			else
			{
				// Unknown types get the shared unsupported-type text instead of an exception.
				return ErrorMessages.UnsupportedTypeName;
			}
		}

		/// <exclude/>
		public static OleDbType StdTypeToOleDBType(Type stdType)
		{
			// Scans the .NET table, for example typeof(int) gives Integer; a type that is not
			// listed, such as object, falls through to Variant.
			for (int i = 0; i < m_DotNetFieldTypes.Count; i++)
			{
				if (m_DotNetFieldTypes[i].Key.Equals(stdType))
				{
					return m_DotNetFieldTypes[i].OleDbType;
				}
			}

			return OleDbType.Variant;
		}

		/// <exclude/>
		public static Type OleDBTypeToStdType(OleDbType oledbType)
		{
			// Scans the OLE DB table, for example OleDbType.Char gives string; an OleDbType that
			// is not listed gives typeof(object).
			for (int i = 0; i < m_OleDBFieldTypes.Count; i++)
			{
				if (m_OleDBFieldTypes[i].Key.Equals(oledbType))
				{
					return m_OleDBFieldTypes[i].StdType;
				}
			}

			return typeof(object);
		}

		/// <exclude/>
		public static DbType StdTypeToDBType(Type stdType)
		{
			// Maps by TypeCode; Guid, TimeSpan, byte[] and other types whose TypeCode is Object or
			// Empty reach the default branch.
			switch (Type.GetTypeCode(stdType))
			{
				case TypeCode.Boolean:
					return DbType.Boolean;
				case TypeCode.Byte:
					return DbType.Byte;
				case TypeCode.Char:
					// char is reported as an unsigned 16-bit integer, not as a string.
					return DbType.UInt16;
				case TypeCode.DateTime:
					return DbType.DateTime;
				case TypeCode.Decimal:
					return DbType.Decimal;
				case TypeCode.Double:
					return DbType.Double;
				case TypeCode.Int16:
					return DbType.Int16;
				case TypeCode.Int32:
					return DbType.Int32;
				case TypeCode.Int64:
					return DbType.Int64;
				case TypeCode.SByte:
					return DbType.SByte;
				case TypeCode.Single:
					return DbType.Single;
				case TypeCode.String:
					return DbType.String;
				case TypeCode.UInt16:
					return DbType.UInt16;
				case TypeCode.UInt32:
					return DbType.UInt32;
				case TypeCode.UInt64:
					return DbType.UInt64;
				default:
					// Guid has no TypeCode of its own, so it is checked explicitly here.
					if (stdType == typeof(Guid))
					{
						return DbType.Guid;
					}
					// The fallback for any type not handled above, including TimeSpan and byte[];
					// a null type also ends here, because Type.GetTypeCode(null) gives
					// TypeCode.Empty.
					return DbType.Object;
			}
		}

		/// <summary>
		/// Casts the stored entry; an index outside 0 to Count-1 throws ArgumentOutOfRangeException
		/// from the ArrayList, so GetTypeNameAt does no range checking of its own.
		/// </summary>
		private FieldTypeEntry this[int index]
		{
			get
			{
				return (FieldTypeEntry)m_Types[index];
			}
		}
	}
}
