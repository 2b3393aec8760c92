using System;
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

		internal TableViewCommand(DiagramSession session, TableView tableView, SimpleTableView rowset, Connection connection, ViewLink viewLink)
		{
			this.session = session;
			this.tableView = tableView;
			this.rowset = rowset;
			this.connection = connection;
			this.viewLink = viewLink;
		}

		internal override void Hookup(FilterConditions filter, ref VirtualFetchInfo virtualFetchInfo)
		{
			throw new NotImplementedException();
		}
	}
}
