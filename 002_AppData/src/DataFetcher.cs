using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Text;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// Fills a rowset from the database: SchemaLoader.FetchData hooks each fetcher up once the
	/// connections are open.
	/// </summary>
	internal abstract class DataFetcher
	{
		/// <summary>
		/// Runs the fetch with the filter conditions; a virtual fetch passes the page it asks for
		/// and gets back the fetch info as done.
		/// </summary>
		internal abstract void Hookup(FilterConditions filter, ref VirtualFetchInfo virtualFetchInfo);
	}

	/// <summary>
	/// Fetches the rows of a simple table view with one SELECT over its connection.
	/// </summary>
	internal class TableViewCommand : DataFetcher
	{
		private DiagramSession session;
		private TableView tableView;
		private SimpleTableView rowset;
		private Connection connection;
		private ViewLink viewLink;
		// The clauses of the last SELECT made, for the generate-SQL hooks.
		private string clauseFields, clauseFrom, clauseWhere, clauseOrderBy;

		internal TableViewCommand(DiagramSession session, TableView tableView, SimpleTableView rowset, Connection connection, ViewLink viewLink)
		{
			this.session = session;
			this.tableView = tableView;
			this.rowset = rowset;
			this.connection = connection;
			this.viewLink = viewLink;
		}

		/// <summary>
		/// Runs the SELECT of the view's table and adds its rows: each to the table rowset (a row
		/// already there, found by key, is used again) and to the view, which refers to it.
		/// Views that are ignored at fill, and tables with no database table, fetch nothing. The
		/// fetch info handed back names the view and the sort its rows came in.
		/// </summary>
		internal override void Hookup(FilterConditions filter, ref VirtualFetchInfo virtualFetchInfo)
		{
			if (virtualFetchInfo == null)
				virtualFetchInfo = new VirtualFetchInfo(tableView.Name, tableView.FillSort);
			DbTable table = tableView.Table as DbTable;
			if (tableView.FillIgnore || table == null || connection == null || table.DataMode == DataModeEnum.Unbound)
				return;
			SimpleTable2 tableRowset = viewLink.SimpleEntity;
			ArrayList parameters = new ArrayList();
			BuildSelect(table, filter, parameters);
			IDbCommand command = SqlGeneration.SelectCommand(session, tableView, filter, connection, parameters,
				clauseFields, clauseFrom, clauseWhere, clauseOrderBy);
			if (command == null)
				return;

			FieldDefinition[] keys = tableRowset.ColumnArray;
			using (IDataReader reader = command.ExecuteReader())
			{
				while (reader.Read())
				{
					object[] values = new object[tableRowset.Storage.Columns.Count];
					for (int i = 0; i < values.Length; i++)
						values[i] = DBNull.Value;
					for (int i = 0; i < tableRowset.Columns.Count; i++)
					{
						ColumnField column = (ColumnField)tableRowset.Columns[i];
						if (column.SchemaField is DbTableField)
							values[column.StorageColumn] = reader.GetValue(reader.GetOrdinal(((DbTableField)column.SchemaField).DbFieldName));
					}
					int tableIndex = -1;
					if (keys != null)
					{
						object[] key = new object[keys.Length];
						for (int k = 0; k < keys.Length; k++)
							key[k] = values[((ColumnField)keys[k]).StorageColumn];
						tableIndex = tableRowset.FindRowIndex(key);
					}
					if (tableIndex == -1)
					{
						DataItem added = tableRowset.AddRow(values);
						FieldCalculator.For(tableRowset).Fetched(added);
						tableIndex = added.RowIndex;
					}

					object[] viewValues = new object[rowset.Storage.Columns.Count];
					for (int i = 0; i < viewValues.Length; i++)
						viewValues[i] = DBNull.Value;
					viewValues[viewLink.Index] = tableIndex;
					FieldCalculator.For(rowset).Fetched(rowset.AddRow(viewValues));
				}
			}
			tableRowset.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
			rowset.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
		}

		/// <summary>
		/// SELECT of the table's database fields from its database table (or from its own SELECT
		/// in SqlBased mode), names quoted as the connection's dialect says, WHERE the filter
		/// conditions of this view hold (their values added to parameters), ORDER BY the view's
		/// FillSort.
		/// </summary>
		internal string BuildSelect(DbTable table, FilterConditions filter, ArrayList parameters)
		{
			StringBuilder sql = new StringBuilder("SELECT ");
			bool first = true;
			foreach (TableField field in table.Fields)
			{
				DbTableField dbField = field as DbTableField;
				if (dbField == null)
					continue;
				if (!first)
					sql.Append(", ");
				sql.Append(connection.QuoteName(dbField.DbFieldName));
				first = false;
			}
			clauseFields = sql.ToString(7, sql.Length - 7);
			sql.Append(" FROM ");
			if (table.DataMode == DataModeEnum.SqlBased)
				sql.Append("(").Append(table.SelectCommandText).Append(") ").Append(connection.QuoteName(table.Name));
			else
				sql.Append(connection.QuoteName(table.DbTableName));
			clauseFrom = sql.ToString(clauseFields.Length + 13, sql.Length - clauseFields.Length - 13);

			string where = "";
			if (filter != null)
			{
				foreach (FilterCondition condition in filter)
				{
					if (condition.TableView != tableView || condition.IsCustom)
						continue;
					if (condition.HasCriteria && condition.CriteriaApplyDirectly && condition.Criteria.Trim().Length != 0)
						where += (where.Length == 0 ? "" : " AND ") + "(" + condition.Criteria + ")";
					for (int i = 0; i < condition.FieldNames.Count; i++)
					{
						string name = (string)condition.FieldNames[i];
						where += (where.Length == 0 ? "" : " AND ") + connection.QuoteName(DbFieldName(name)) + " = "
							+ connection.GetParameterMarker(parameters.Count + 1, name);
						parameters.Add(condition.Values[i]);
					}
				}
			}
			clauseWhere = where;
			if (where.Length != 0)
				sql.Append(" WHERE ").Append(where);

			string orderBy = "";
			foreach (string part in tableView.FillSort.Split(','))
			{
				string[] words = part.Trim().Split(new char[] { ' ' }, 2);
				if (words[0].Length == 0)
					continue;
				orderBy += (orderBy.Length == 0 ? "" : ", ") + connection.QuoteName(DbFieldName(words[0]))
					+ (words.Length > 1 ? " " + words[1].Trim() : "");
			}
			clauseOrderBy = orderBy;
			if (orderBy.Length != 0)
				sql.Append(" ORDER BY ").Append(orderBy);
			return sql.ToString();
		}

		/// <summary>The database field behind the view field of that name; the name itself if there is none.</summary>
		private string DbFieldName(string viewFieldName)
		{
			TableViewField field = tableView.Fields[viewFieldName];
			DbTableField dbField = field == null ? null : field.TableField as DbTableField;
			return dbField == null ? viewFieldName : dbField.DbFieldName;
		}
	}
}
