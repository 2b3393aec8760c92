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
	/// The table views of a composite table, each with the relation node made for it, in the
	/// order they are joined (the first one is the root).
	/// </summary>
	internal class CompositeBuilder
	{
		private TableView tableView;
		private ArrayList rows = new ArrayList();
		internal int m_totalCount;

		internal CompositeBuilder(TableView tableView)
		{
			this.tableView = tableView;
		}

		internal CompositeRow AddConnectionTableView()
		{
			CompositeRow row = new CompositeRow();
			rows.Add(row);
			m_totalCount = rows.Count;
			return row;
		}

		internal CompositeRow GetConnectionTableView(int index)
		{
			return (CompositeRow)rows[index];
		}

		/// <summary>The entry of the table view, or null.</summary>
		internal CompositeRow FindConnectionTableView(TableView view)
		{
			foreach (CompositeRow row in rows)
			{
				if (row.m_tableView == view)
					return row;
			}
			return null;
		}
	}

	/// <summary>
	/// One table view of a composite table: its parent entry, the view relation that joins it
	/// to the parent, its relation node, and the number of the connection it is fetched over.
	/// </summary>
	internal class CompositeRow
	{
		internal TableView m_tableView;
		internal CompositeRow m_parent;
		internal ViewRelation m_rel;
		internal RelationNode m_tableViewGenerator;
		internal int m_connection;
	}

	/// <summary>
	/// Fetches the rows of a composite table view: one sub-fetch per connection its tables use.
	/// </summary>
	internal class CompositeTableBuilder : DataFetcher
	{
		private DiagramSession session;
		private TableView tableView;
		private CompositeTableView view;
		private ArrayList subConnections = new ArrayList();

		internal CompositeTableBuilder(DiagramSession session, TableView tableView, CompositeTableView view)
		{
			this.session = session;
			this.tableView = tableView;
			this.view = view;
		}

		internal void AddSubConnection(CompositeConnectionBuilder builder)
		{
			subConnections.Add(builder);
		}

		/// <summary>The relation node made for the table view of the composite definition.</summary>
		internal RelationNode Node(TableView member)
		{
			return session.GetTableViewProvider(tableView).FindConnectionTableView(member).m_tableViewGenerator;
		}

		/// <summary>The composite view being fetched.</summary>
		internal TableView TableView
		{
			get { return tableView; }
		}

		internal DiagramSession Session
		{
			get { return session; }
		}

		/// <summary>
		/// Runs the joined SELECT of each connection and adds one composite row per joined row:
		/// the rows of the member tables go to their table rowsets (a row already there, found by
		/// key, is used again), and the composite row keeps their positions in its reference
		/// columns. The joins of a later connection are made here against the rows already got.
		/// </summary>
		internal override void Hookup(FilterConditions filter, ref VirtualFetchInfo virtualFetchInfo)
		{
			// A view with a data cache gets back the order of its rows; it fetches them all.
			if (virtualFetchInfo == null && view.DiagramBinding != null)
				virtualFetchInfo = new VirtualFetchInfo(tableView.Name, tableView.FillSort);
			if (tableView.FillIgnore || subConnections.Count == 0)
				return;
			ArrayList rows = null;
			ArrayList tables = new ArrayList();
			foreach (CompositeConnectionBuilder builder in subConnections)
				rows = builder.Fetch(filter, rows, tables);

			foreach (Hashtable row in rows)
			{
				object[] values = new object[view.Storage.Columns.Count];
				for (int i = 0; i < values.Length; i++)
					values[i] = DBNull.Value;
				foreach (DictionaryEntry entry in row)
				{
					values[((RelationNode)entry.Key).Index] = entry.Value;
					TimestampRelationNode lookup = entry.Key as TimestampRelationNode;
					// A looked-up row is found again through the data relation at first read.
					if (lookup != null)
						values[lookup.TimestampOrdinal] = -2L;
				}
				FieldCalculator.For(view).Fetched(view.AddRow(values));
			}
			foreach (Rowset table in tables)
				table.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
			view.CompositeTable.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
			view.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
		}
	}

	/// <summary>
	/// The part of a composite fetch that goes over one connection: a joined SELECT of its table views.
	/// </summary>
	internal class CompositeConnectionBuilder
	{
		private CompositeTableBuilder owner;
		private int index;
		private Connection connection;
		private ArrayList tableViews = new ArrayList();
		// The clauses of the last SELECT made, for the generate-SQL hooks.
		private string clauseFields, clauseFrom, clauseWhere, clauseOrderBy;

		internal CompositeConnectionBuilder(CompositeTableBuilder owner, int index, Connection connection)
		{
			this.owner = owner;
			this.index = index;
			this.connection = connection;
		}

		internal void AddTableView(TableView tableView, ViewRelation relation, TableView parent, ParentRelationNode node)
		{
			tableViews.Add(new object[] { tableView, relation, parent, node });
		}

		internal void AddTableView(TableView tableView, ViewRelation relation, TableView parent, TimestampRelationNode node)
		{
			tableViews.Add(new object[] { tableView, relation, parent, node });
		}

		/// <summary>
		/// Runs the SELECT and gives the joined rows, each a table of the positions of its table
		/// rows by relation node (-1 where an outer join found no row). The first connection's
		/// rows are the result; a later connection's rows are joined to the given ones through
		/// the data relation of its first table view, as its view relation says.
		/// </summary>
		internal ArrayList Fetch(FilterConditions filter, ArrayList rows, ArrayList tables)
		{
			ArrayList fetched = new ArrayList();
			if (connection != null)
			{
				ArrayList parameters = new ArrayList();
				ArrayList columns = new ArrayList();
				BuildSelect(filter, parameters, columns);
				IDbCommand command = SqlGeneration.SelectCommand(owner.Session, owner.TableView, filter, connection, parameters,
					clauseFields, clauseFrom, clauseWhere, clauseOrderBy);
				using (IDataReader reader = command == null ? null : command.ExecuteReader())
				{
					while (reader != null && reader.Read())
					{
						Hashtable row = new Hashtable();
						int ordinal = 0;
						for (int k = 0; k < tableViews.Count; k++)
						{
							RelationNode node = Node(k);
							ColumnField[] fields = (ColumnField[])columns[k];
							object[] values = new object[node.ChildRowset.Storage.Columns.Count];
							for (int i = 0; i < values.Length; i++)
								values[i] = DBNull.Value;
							for (int i = 0; i < fields.Length; i++)
								values[fields[i].StorageColumn] = reader.GetValue(ordinal++);
							row[node] = FindOrAdd((SimpleTable2)node.ChildRowset, values, tables);
						}
						fetched.Add(row);
					}
				}
			}
			if (rows == null)
				return fetched;

			// A later connection: each row so far meets the fetched rows whose first table row is
			// related to its row of the parent table view.
			RelationNode first = Node(0);
			ViewRelation relation = (ViewRelation)((object[])tableViews[0])[1];
			RelationNode parentNode = owner.Node((TableView)((object[])tableViews[0])[2]);
			ArrayList joined = new ArrayList();
			foreach (Hashtable row in rows)
			{
				int parentIndex = parentNode == null ? -1 : (int)row[parentNode];
				ArrayList related = new ArrayList();
				if (parentIndex != -1 && first.StorageRelation != null)
				{
					StorageRow parentRow = parentNode.ChildRowset.GetDataRow(parentIndex);
					related.AddRange(RelationRows.Related(first.StorageRelation, parentRow, first.StorageRelation.ParentTable != parentRow.Table));
				}
				bool matched = false;
				foreach (Hashtable part in fetched)
				{
					if (!related.Contains(part[first]))
						continue;
					Hashtable both = (Hashtable)row.Clone();
					foreach (DictionaryEntry entry in part)
						both[entry.Key] = entry.Value;
					joined.Add(both);
					matched = true;
				}
				if (!matched && IsOuter(relation))
				{
					Hashtable alone = (Hashtable)row.Clone();
					for (int k = 0; k < tableViews.Count; k++)
						alone[Node(k)] = -1;
					joined.Add(alone);
				}
			}
			return joined;
		}

		/// <summary>
		/// The clauses of the SELECT: the database fields of each table view's table under the
		/// view's alias (its name when it has none), the views joined ON their view relations' join conditions:
		/// an outer join where a view looks up one row (many-to-one) and the relation asks for
		/// it, else an inner join. WHERE the filter conditions on the composite view's fields that
		/// come from these views hold (values as parameters); the first connection orders by the
		/// composite view's FillSort. columns gets, per table view, the table's columns read.
		/// </summary>
		internal void BuildSelect(FilterConditions filter, ArrayList parameters, ArrayList columns)
		{
			StringBuilder select = new StringBuilder();
			StringBuilder from = new StringBuilder();
			for (int k = 0; k < tableViews.Count; k++)
			{
				object[] entry = (object[])tableViews[k];
				TableView tableView = (TableView)entry[0];
				ViewRelation relation = (ViewRelation)entry[1];
				string alias = Alias(tableView);
				ArrayList fields = new ArrayList();
				foreach (FieldDefinition column in Node(k).ChildRowset.Columns)
				{
					DbTableField dbField = column.SchemaField as DbTableField;
					if (dbField == null)
						continue;
					select.Append(select.Length == 0 ? "" : ", ").Append(alias).Append('.').Append(connection.QuoteName(dbField.DbFieldName));
					fields.Add(column);
				}
				columns.Add(fields.ToArray(typeof(ColumnField)));

				DbTable table = (DbTable)tableView.Table;
				string source = table.DataMode == DataModeEnum.SqlBased ? "(" + table.SelectCommandText + ")" : connection.QuoteName(table.DbTableName);
				if (k == 0)
				{
					from.Append(source).Append(' ').Append(alias);
					continue;
				}
				from.Append(IsOuter(relation) ? " LEFT OUTER JOIN " : " INNER JOIN ").Append(source).Append(' ').Append(alias).Append(" ON ");
				string parentAlias = Alias((TableView)entry[2]);
				bool firstCondition = true;
				foreach (JoinCondition join in relation.BuildJoinConditions())
				{
					from.Append(firstCondition ? "" : " AND ").Append(parentAlias).Append('.').Append(connection.QuoteName(((DbTableField)join.ParentField).DbFieldName))
						.Append(" = ").Append(alias).Append('.').Append(connection.QuoteName(((DbTableField)join.ChildField).DbFieldName));
					firstCondition = false;
				}
			}
			clauseFields = select.ToString();
			clauseFrom = from.ToString();

			string where = "";
			if (filter != null)
			{
				foreach (FilterCondition condition in filter)
				{
					if (condition.TableView != owner.TableView || condition.IsCustom)
						continue;
					if (index == 0 && condition.HasCriteria && condition.CriteriaApplyDirectly && condition.Criteria.Trim().Length != 0)
						where += (where.Length == 0 ? "" : " AND ") + "(" + condition.Criteria + ")";
					for (int i = 0; i < condition.FieldNames.Count; i++)
					{
						string name = (string)condition.FieldNames[i];
						string column = ColumnName(name);
						if (column == null)
							continue;
						where += (where.Length == 0 ? "" : " AND ") + column + " = " + connection.GetParameterMarker(parameters.Count + 1, name);
						parameters.Add(condition.Values[i]);
					}
				}
			}
			clauseWhere = where;

			string orderBy = "";
			foreach (string part in index == 0 ? owner.TableView.FillSort.Split(',') : new string[0])
			{
				string[] words = part.Trim().Split(new char[] { ' ' }, 2);
				string column = words[0].Length == 0 ? null : ColumnName(words[0]);
				if (column != null)
					orderBy += (orderBy.Length == 0 ? "" : ", ") + column + (words.Length > 1 ? " " + words[1].Trim() : "");
			}
			clauseOrderBy = orderBy;
		}

		/// <summary>The relation node made for the k-th table view.</summary>
		private RelationNode Node(int k)
		{
			return (RelationNode)((object[])tableViews[k])[3];
		}

		/// <summary>Whether the join keeps the parent's row where it finds no partner row.</summary>
		private static bool IsOuter(ViewRelation relation)
		{
			return relation.Cardinality == RelationCardinalityEnum.ManyToOne && relation.OuterJoinInManyToOne;
		}

		private string Alias(TableView tableView)
		{
			return connection.QuoteName(tableView.Alias.Length != 0 ? tableView.Alias : tableView.Name);
		}

		/// <summary>
		/// The aliased database column behind the composite view's field of that name, or null
		/// where it comes from no table view of this connection.
		/// </summary>
		private string ColumnName(string viewFieldName)
		{
			TableViewField field = owner.TableView.Fields[viewFieldName];
			CompositeTableField compositeField = field == null ? null : field.TableField as CompositeTableField;
			TableViewField source = compositeField == null ? null : compositeField.TableViewField;
			DbTableField dbField = source == null ? null : source.TableField as DbTableField;
			if (dbField == null)
				return null;
			foreach (object[] entry in tableViews)
			{
				if (entry[0] == source.TableView)
					return Alias(source.TableView) + "." + connection.QuoteName(dbField.DbFieldName);
			}
			return null;
		}

		/// <summary>
		/// The position in the table rowset of the row with the values: the row already there
		/// with the same key, else a new one; -1 where the key (or, with no key, every value) is
		/// null, as an outer join gives for a missing row.
		/// </summary>
		private static int FindOrAdd(SimpleTable2 table, object[] values, ArrayList tables)
		{
			FieldDefinition[] keys = table.ColumnArray;
			object[] key = new object[keys == null ? 0 : keys.Length];
			bool empty = true;
			for (int k = 0; k < key.Length; k++)
			{
				key[k] = values[((ColumnField)keys[k]).StorageColumn];
				empty &= key[k] == DBNull.Value;
			}
			if (key.Length == 0)
			{
				foreach (object value in values)
					empty &= value == DBNull.Value;
			}
			if (empty)
				return -1;
			int index = key.Length == 0 ? -1 : table.FindRowIndex(key);
			if (index == -1)
			{
				DataItem added = table.AddRow(values);
				FieldCalculator.For(table).Fetched(added);
				index = added.RowIndex;
			}
			if (!tables.Contains(table))
				tables.Add(table);
			return index;
		}
	}
}
