using System;
using App.Data.SchemaObjects;

namespace App.Data
{
	public delegate void UpdateEventHandler(object sender, UpdateEventArgs e);

	/// <summary>An update of a data set's changes: its status, which a handler before the update may set to stop it, and the errors met.</summary>
	public class UpdateEventArgs : EventArgs
	{
		private DataSetEventStatusEnum status;
		private Exception errors;

		public UpdateEventArgs(DataSetEventStatusEnum status, Exception errors)
		{
			this.status = status;
			this.errors = errors;
		}

		public DataSetEventStatusEnum Status
		{
			get { return status; }
			set { status = value; }
		}

		public Exception Errors
		{
			get { return errors; }
		}
	}

	public delegate void UpdateRowEventHandler(object sender, UpdateRowEventArgs e);

	/// <summary>
	/// A row written to the database: the row, the commands that write it (a handler before the
	/// write may replace them), the status, and after the write its errors and the SQL result.
	/// </summary>
	public class UpdateRowEventArgs : EventArgs
	{
		private C1DataRow row;
		private RowEventStatusEnum status;
		private Exception errors;
		private SqlResultStatusEnum sqlStatus;
		private object insertCommand;
		private object deleteCommand;
		private object updateCommand;
		private object selectCommand;

		public UpdateRowEventArgs(C1DataRow row, RowEventStatusEnum status, Exception errors, SqlResultStatusEnum sqlStatus,
			object insertCommand, object deleteCommand, object updateCommand, object selectCommand)
		{
			this.row = row;
			this.status = status;
			this.errors = errors;
			this.sqlStatus = sqlStatus;
			this.insertCommand = insertCommand;
			this.deleteCommand = deleteCommand;
			this.updateCommand = updateCommand;
			this.selectCommand = selectCommand;
		}

		public C1DataRow Row
		{
			get { return row; }
		}

		public RowEventStatusEnum Status
		{
			get { return status; }
			set { status = value; }
		}

		public Exception Errors
		{
			get { return errors; }
			set { errors = value; }
		}

		public SqlResultStatusEnum SqlStatus
		{
			get { return sqlStatus; }
			set { sqlStatus = value; }
		}

		public object InsertCommand
		{
			get { return insertCommand; }
			set { insertCommand = value; }
		}

		public object DeleteCommand
		{
			get { return deleteCommand; }
			set { deleteCommand = value; }
		}

		public object UpdateCommand
		{
			get { return updateCommand; }
			set { updateCommand = value; }
		}

		public object SelectCommand
		{
			get { return selectCommand; }
			set { selectCommand = value; }
		}
	}

	/// <summary>
	/// The SELECT made for a table view: the view, the filter, the status, the command and SQL
	/// text (a handler may replace them), and after the SQL is made, its clauses.
	/// </summary>
	public class GenerateSqlEventArgs : EventArgs
	{
		private TableView tableView;
		private FilterConditions filter;
		private DataSetEventStatusEnum status;
		private object command;
		private string sql;
		private string clauseFields = "";
		private string clauseFrom = "";
		private string clauseWhere = "";
		private string clauseOrderBy = "";

		public GenerateSqlEventArgs(TableView tableView, FilterConditions filter, DataSetEventStatusEnum status,
			object command, string sql)
		{
			this.tableView = tableView;
			this.filter = filter;
			this.status = status;
			this.command = command;
			this.sql = sql;
		}

		public GenerateSqlEventArgs(TableView tableView, FilterConditions filter, DataSetEventStatusEnum status,
			object command, string sql, string clauseFields, string clauseFrom, string clauseWhere, string clauseOrderBy)
			: this(tableView, filter, status, command, sql)
		{
			this.clauseFields = clauseFields;
			this.clauseFrom = clauseFrom;
			this.clauseWhere = clauseWhere;
			this.clauseOrderBy = clauseOrderBy;
		}

		public virtual TableView TableView
		{
			get { return tableView; }
		}

		public FilterConditions Filter
		{
			get { return filter; }
		}

		public DataSetEventStatusEnum Status
		{
			get { return status; }
			set { status = value; }
		}

		public object Command
		{
			get { return command; }
			set { command = value; }
		}

		public string Sql
		{
			get { return sql; }
			set { sql = value; }
		}

		public string ClauseFields
		{
			get { return clauseFields; }
		}

		public string ClauseFrom
		{
			get { return clauseFrom; }
		}

		public string ClauseWhere
		{
			get { return clauseWhere; }
		}

		public string ClauseOrderBy
		{
			get { return clauseOrderBy; }
		}
	}
}
