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
		/// Views that are ignored at fill, and tables with no database table, fetch nothing.
		/// A view with a data cache gets back the fetch info with the order of its rows; in a
		/// virtual mode it reads one page of SegmentRowLimit rows in that order, after (or
		/// before) the start values the info holds, and the info tells whether rows lie beyond.
		/// </summary>
		internal override void Hookup(FilterConditions filter, ref VirtualFetchInfo virtualFetchInfo)
		{
			if (virtualFetchInfo == null && rowset.DiagramBinding != null)
				virtualFetchInfo = new VirtualFetchInfo(tableView.Name, PageSort());
			bool paged = virtualFetchInfo != null && (tableView.DataAccessMode == DataAccessModeEnum.VirtualAutomatic
				|| tableView.DataAccessMode == DataAccessModeEnum.VirtualUnlimited);
			DbTable table = tableView.Table as DbTable;
			if (tableView.FillIgnore || table == null || connection == null || table.DataMode == DataModeEnum.Unbound)
				return;
			SimpleTable2 tableRowset = viewLink.SimpleEntity;
			ArrayList parameters = new ArrayList();
			BuildSelect(table, filter, parameters, paged ? virtualFetchInfo : null);
			IDbCommand command = SqlGeneration.SelectCommand(session, tableView, filter, connection, parameters,
				clauseFields, clauseFrom, clauseWhere, clauseOrderBy);
			if (command == null)
				return;

			ArrayList rows = new ArrayList();
			using (IDataReader reader = command.ExecuteReader())
			{
				// A page reads one row more than it keeps, to know whether rows lie beyond it.
				while ((!paged || rows.Count <= tableView.SegmentRowLimit) && reader.Read())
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
					rows.Add(values);
				}
			}
			if (paged)
			{
				virtualFetchInfo.AtEnd = rows.Count <= tableView.SegmentRowLimit;
				if (!virtualFetchInfo.AtEnd)
					rows.RemoveAt(rows.Count - 1);
				if (virtualFetchInfo.Backward)
					rows.Reverse();
			}

			FieldDefinition[] keys = tableRowset.ColumnArray;
			foreach (object[] values in rows)
			{
				int tableIndex = -1;
				if (keys != null)
				{
					object[] key = new object[keys.Length];
					for (int k = 0; k < keys.Length; k++)
						key[k] = values[((ColumnField)keys[k]).StorageColumn];
					tableIndex = tableRowset.FindRowIndex(key);
				}
				if (tableIndex == -1)
					tableIndex = tableRowset.AddRow(values).RowIndex;

				object[] viewValues = new object[rowset.Storage.Columns.Count];
				for (int i = 0; i < viewValues.Length; i++)
					viewValues[i] = DBNull.Value;
				viewValues[viewLink.Index] = tableIndex;
				rowset.AddRow(viewValues);
			}
			tableRowset.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
			rowset.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
		}

		/// <summary>
		/// The order of the view's rows in a data cache: FillSort, then the view fields over key
		/// fields that it leaves out, so that no two rows sort alike.
		/// </summary>
		private string PageSort()
		{
			string sort = tableView.FillSort.Trim();
			ArrayList named = new ArrayList();
			foreach (string part in sort.Split(','))
				named.Add(part.Trim().Split(' ')[0].ToUpper(System.Globalization.CultureInfo.InvariantCulture));
			foreach (TableViewField field in tableView.Fields)
			{
				if (field.TableField != null && field.TableField.PrimaryKey
					&& !named.Contains(field.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture)))
					sort += (sort.Length == 0 ? "" : ", ") + field.Name;
			}
			return sort;
		}

		/// <summary>
		/// The clauses of the SELECT: the table's database fields from its database table (or
		/// from its own SELECT in SqlBased mode), names quoted as the connection's dialect says,
		/// WHERE the filter conditions of this view hold (their values added to parameters),
		/// ORDER BY the view's FillSort; for a page, ORDER BY its Sort (reversed when read
		/// backward), and WHERE rows lie past its start values.
		/// </summary>
		internal void BuildSelect(DbTable table, FilterConditions filter, ArrayList parameters, VirtualFetchInfo page)
		{
			StringBuilder fields = new StringBuilder();
			bool first = true;
			foreach (TableField field in table.Fields)
			{
				DbTableField dbField = field as DbTableField;
				if (dbField == null)
					continue;
				if (!first)
					fields.Append(", ");
				fields.Append(connection.QuoteName(dbField.DbFieldName));
				first = false;
			}
			clauseFields = fields.ToString();
			if (table.DataMode == DataModeEnum.SqlBased)
				clauseFrom = "(" + table.SelectCommandText + ") " + connection.QuoteName(table.Name);
			else
				clauseFrom = connection.QuoteName(table.DbTableName);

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
			string[] order = (page == null ? tableView.FillSort : page.Sort).Split(',');
			if (page != null && page.StartValues != null)
			{
				// Rows past the start values in the order: (a > ?) OR (a = ? AND b > ?) ..., the
				// comparison turned for a descending column and for a page read backward.
				string seek = "";
				for (int i = 0; i < order.Length; i++)
				{
					string term = "";
					for (int j = 0; j <= i; j++)
					{
						string[] words = order[j].Trim().Split(' ');
						bool greater = (words.Length > 1 && words[words.Length - 1].ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "DESC") == page.Backward;
						term += (j == 0 ? "" : " AND ") + connection.QuoteName(DbFieldName(words[0]))
							+ (j < i ? " = " : greater ? " > " : " < ") + connection.GetParameterMarker(parameters.Count + 1, words[0]);
						parameters.Add(page.StartValues[j]);
					}
					seek += (seek.Length == 0 ? "(" : " OR (") + term + ")";
				}
				where += (where.Length == 0 ? "" : " AND ") + "(" + seek + ")";
			}
			clauseWhere = where;

			string orderBy = "";
			foreach (string part in order)
			{
				string[] words = part.Trim().Split(new char[] { ' ' }, 2);
				if (words[0].Length == 0)
					continue;
				bool descending = words.Length > 1 && words[1].Trim().ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "DESC";
				orderBy += (orderBy.Length == 0 ? "" : ", ") + connection.QuoteName(DbFieldName(words[0]))
					+ (page != null && page.Backward ? (descending ? " ASC" : " DESC") : (words.Length > 1 ? " " + words[1].Trim() : ""));
			}
			clauseOrderBy = orderBy;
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
