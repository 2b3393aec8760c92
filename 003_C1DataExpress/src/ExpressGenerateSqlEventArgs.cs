/*
 * Event data for SQL generation on express tables. Both constructors pass every argument to
 * GenerateSqlEventArgs. The class adds the table view's name and hides the table view itself from
 * editor browsing.
 */
namespace C1.Data.Express
{
	using System.ComponentModel;
	using System.Data.Common;
	using System.Windows.Forms;
	using App.Data;
	using App.Data.SchemaObjects;

	//-------------------------------------------------------------------------------------------
	#region ** class ExpressGenerateSqlEventArgs

	public class ExpressGenerateSqlEventArgs : GenerateSqlEventArgs
	{
		internal ExpressGenerateSqlEventArgs(TableView diagEntity, FilterConditions filter, DataSetEventStatusEnum status, 
			object command, string sql)
			: base(diagEntity, filter, status, command, sql)
		{
		}

		/// <summary>
		/// The longer constructor also carries the fields, from, where and order-by clauses of the
		/// generated statement.
		/// </summary>
		internal ExpressGenerateSqlEventArgs(TableView diagEntity, FilterConditions filter, DataSetEventStatusEnum status, 
			object command, string sql, string clauseFields, string clauseFrom, string clauseWhere, 
			string clauseOrderBy)
			: base(diagEntity, filter, status, command, sql, clauseFields, clauseFrom, clauseWhere, clauseOrderBy)
		{
		}

		/// <summary>
		/// The name of the table view whose SQL is generated.
		/// </summary>
		public string TableName
		{
			get
			{
				// Reads the name through the base TableView, so a non-null table view is required.
				return TableView.Name;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public override TableView TableView
		{
			get
			{
				return base.TableView;
			}
		}

	} // end of class ExpressGenerateSqlEventArgs

	#endregion

} // end of outer namespace
