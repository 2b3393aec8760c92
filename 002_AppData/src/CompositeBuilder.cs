using System;
using System.Collections;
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

		internal override void Hookup(FilterConditions filter, ref VirtualFetchInfo virtualFetchInfo)
		{
			throw new NotImplementedException();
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
	}
}
