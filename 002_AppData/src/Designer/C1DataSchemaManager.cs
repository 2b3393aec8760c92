using System;
using System.Globalization;
using App.Data.SchemaObjects;

namespace App.Data.Designer
{
	/// <summary>
	/// Finds the schema objects that stand for database objects.
	/// </summary>
	internal class C1DataSchemaManager
	{
		private C1DataSchemaManager() {}

		/// <summary>The table of the connection's schema bound to the database table, or null.</summary>
		internal static DbTable GetDBTable(Connection connection, string dbTableName)
		{
			foreach (Table table in connection.Schema.Tables)
			{
				DbTable dbTable = table as DbTable;
				if (dbTable != null && dbTable.Connection == connection
					&& string.Compare(dbTable.DbTableName, dbTableName, true, CultureInfo.InvariantCulture) == 0)
					return dbTable;
			}
			return null;
		}

		/// <summary>The field of the table bound to the database field, or null.</summary>
		internal static DbTableField GetDBTableField(Table table, string dbFieldName)
		{
			foreach (TableField field in table.Fields)
			{
				DbTableField dbField = field as DbTableField;
				if (dbField != null && string.Compare(dbField.DbFieldName, dbFieldName, true, CultureInfo.InvariantCulture) == 0)
					return dbField;
			}
			return null;
		}

		/// <summary>Points the fields that refer to this field by name at its current name.</summary>
		internal static void ReassignRefFieldNames(Field field)
		{
			throw new NotImplementedException();
		}
	}
}
