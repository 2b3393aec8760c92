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

		/// <summary>The field of the table bound to the database field, or null (also for no table).</summary>
		internal static DbTableField GetDBTableField(Table table, string dbFieldName)
		{
			if (table == null)
				return null;
			foreach (TableField field in table.Fields)
			{
				DbTableField dbField = field as DbTableField;
				if (dbField != null && string.Compare(dbField.DbFieldName, dbFieldName, true, CultureInfo.InvariantCulture) == 0)
					return dbField;
			}
			return null;
		}

		/// <summary>
		/// Whether the view field stands for no column of its table (a field the view holds for
		/// its related rows): it cannot be bound in a composite table.
		/// </summary>
		internal static bool IsHiddenRelatedField(TableViewField field)
		{
			return field.TableField == null;
		}

		/// <summary>
		/// Points the table view fields that name this table field (views of its table, in the
		/// schema's data set definitions, whose field of that name has no table field) at it.
		/// </summary>
		internal static void ReassignRefFieldNames(Field field)
		{
			TableField tableField = field as TableField;
			if (tableField == null || tableField.Table == null || tableField.Table.Schema == null)
				return;
			foreach (DataSetDef dataSetDef in tableField.Table.Schema.DataSetDefs)
				foreach (TableView tableView in dataSetDef.TableViews)
				{
					if (tableView.Table != tableField.Table)
						continue;
					foreach (TableViewField viewField in tableView.Fields)
						if (viewField.TableField == null && string.Compare(viewField.Name, field.Name, true, CultureInfo.InvariantCulture) == 0)
							viewField.TableField = tableField;
				}
		}
	}
}
