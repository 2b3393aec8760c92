using System;
using System.Collections;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// What SchemaBuilder works on: the session, the schema table and the rowset made for it.
	/// </summary>
	internal class SchemaContext
	{
		internal DiagramSession m_session;
		internal TableView m_tableView;
		internal SimpleTable m_table;
		internal Rowset m_rowset;
		internal Rowset m_parentRowset;

		internal SchemaContext(DiagramSession session, TableView tableView, SimpleTable table, Rowset rowset, Rowset parentRowset)
		{
			m_session = session;
			m_tableView = tableView;
			m_table = table;
			m_rowset = rowset;
			m_parentRowset = parentRowset;
		}
	}

	/// <summary>
	/// Lists the fields of schema tables as the columns a rowset is made of (m_maps holds one
	/// ColumnList per table added).
	/// </summary>
	internal class SchemaBuilder
	{
		private SchemaContext context;
		internal ArrayList m_maps = new ArrayList();

		internal SchemaBuilder(SchemaContext context, SchemaBuilder parent, Relation relation, TableView tableView, int first, int count)
		{
			this.context = context;
		}

		/// <summary>Adds the fields of the table, in order, as a new column list.</summary>
		internal void AddTableField(SimpleTable table)
		{
			ColumnList list = new ColumnList();
			foreach (TableField field in table.Fields)
				list.m_units.Add(new TableColumn(field));
			m_maps.Add(list);
		}

		/// <summary>Makes the user-object field of a table view made in the designer.</summary>
		internal void CreateUserObjectFieldForTableView(TableView tableView)
		{
			throw new NotImplementedException();
		}
	}

	/// <summary>The columns made from the fields of one table.</summary>
	internal class ColumnList
	{
		internal ArrayList m_units = new ArrayList();
	}

	/// <summary>The column made from one table field.</summary>
	internal class TableColumn
	{
		internal TableField m_tableField;

		internal TableColumn(TableField field)
		{
			m_tableField = field;
		}
	}
}
