using System;
using System.Collections;
using System.Data;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// The SELECT a fetch runs for a table view, as the schema component's generate-SQL hooks
	/// leave it.
	/// </summary>
	internal class SqlGeneration
	{
		/// <summary>
		/// OnBeforeGenerateSql may give a command or SQL text of its own; otherwise the SQL made
		/// from the clauses is used, and OnAfterGenerateSql hears its clauses and may replace it.
		/// The SQL made takes the parameters, a text of a hook's own none. Null, and the view
		/// fetches nothing, where a hook returns another status than Continue.
		/// </summary>
		internal static IDbCommand SelectCommand(DiagramSession session, TableView tableView, FilterConditions filter, Connection connection,
			ArrayList parameters, string clauseFields, string clauseFrom, string clauseWhere, string clauseOrderBy)
		{
			string sql = "SELECT " + clauseFields + " FROM " + clauseFrom + (clauseWhere.Length == 0 ? "" : " WHERE " + clauseWhere)
				+ (clauseOrderBy.Length == 0 ? "" : " ORDER BY " + clauseOrderBy);
			C1SchemaDef schemaDef = session.DataSet == null ? null : session.DataSet.SchemaDefComp;
			if (schemaDef == null)
				return connection.CreateCommand(sql, parameters);

			object command = null;
			string hookSql = null;
			if (schemaDef.BeforeGenerateSql(tableView, filter, DataSetEventStatusEnum.Continue, ref command, ref hookSql) != DataSetEventStatusEnum.Continue)
				return null;
			if (command != null)
				return OnConnection((IDbCommand)command, connection);
			if (hookSql != null && hookSql.Length != 0)
				return connection.CreateCommand(hookSql);

			hookSql = sql;
			if (schemaDef.AfterGenerateSql(tableView, filter, DataSetEventStatusEnum.Continue, ref command, ref hookSql,
				clauseFields, clauseFrom, clauseWhere, clauseOrderBy) != DataSetEventStatusEnum.Continue)
				return null;
			if (command != null)
				return OnConnection((IDbCommand)command, connection);
			return connection.CreateCommand(hookSql, parameters);
		}

		/// <summary>A hook's own command runs on the view's connection where it names none.</summary>
		private static IDbCommand OnConnection(IDbCommand command, Connection connection)
		{
			if (command.Connection == null)
			{
				command.Connection = connection.DbConnection;
				command.Transaction = connection.Transaction;
			}
			return command;
		}
	}
}
