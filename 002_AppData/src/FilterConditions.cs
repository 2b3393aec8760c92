using System;
using System.Collections;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// The filter conditions a data set is filled with, one per table view at most.
	/// </summary>
	public class FilterConditions : CollectionBase
	{
		public FilterCondition this[int index]
		{
			get { return (FilterCondition)List[index]; }
		}

		public int Add(FilterCondition condition)
		{
			return List.Add(condition);
		}
	}

	/// <summary>
	/// A filter condition on the rows of a table view.
	/// </summary>
	public class FilterCondition
	{
		private TableView tableView;
		private string criteria = "";
		private bool isCustom;
		private bool criteriaApplyDirectly;
		private ArrayList fieldNames = new ArrayList();
		private ArrayList values = new ArrayList();

		public FilterCondition() {}

		/// <summary>
		/// A condition that the field of the table view (named as in the view) equals the value;
		/// it goes into the SELECT with the value as a parameter.
		/// </summary>
		public FilterCondition(TableView tableView, string fieldName, object value)
		{
			this.tableView = tableView;
			criteriaApplyDirectly = true;
			Add(fieldName, value);
		}

		/// <summary>Adds that the field of the table view equals the value.</summary>
		public void Add(string fieldName, object value)
		{
			fieldNames.Add(fieldName);
			values.Add(value);
		}

		/// <summary>The fields whose values the condition gives, in the order added.</summary>
		public IList FieldNames
		{
			get { return fieldNames; }
		}

		/// <summary>The values of the fields in FieldNames.</summary>
		public IList Values
		{
			get { return values; }
		}

		public FilterCondition(TableView tableView, string criteria)
		{
			this.tableView = tableView;
			this.criteria = criteria;
		}

		/// <summary>The table view the condition filters; null for a custom condition.</summary>
		public TableView TableView
		{
			get { return tableView; }
			set { tableView = value; }
		}

		/// <summary>The condition on the rows, in the syntax of a WHERE clause.</summary>
		public string Criteria
		{
			get { return criteria; }
			set { criteria = value == null ? "" : value; }
		}

		public bool HasCriteria
		{
			get { return criteria.Trim().Length != 0 || fieldNames.Count != 0; }
		}

		/// <summary>Whether the condition is handled by the application rather than by the SELECT.</summary>
		public bool IsCustom
		{
			get { return isCustom; }
			set { isCustom = value; }
		}

		/// <summary>Whether the criteria go into the SELECT as they are written.</summary>
		public bool CriteriaApplyDirectly
		{
			get { return criteriaApplyDirectly; }
			set { criteriaApplyDirectly = value; }
		}
	}

	/// <summary>
	/// What a virtual-mode fetch asks for: the table view and the sort of its rows.
	/// </summary>
	internal class VirtualFetchInfo
	{
		private string tableViewName;
		private string sort;

		internal VirtualFetchInfo(string tableViewName, string sort)
		{
			this.tableViewName = tableViewName;
			this.sort = sort;
		}

		internal string TableViewName
		{
			get { return tableViewName; }
		}

		internal string Sort
		{
			get { return sort; }
			set { sort = value; }
		}

		/// <summary>The values, in the columns of Sort, of the row the page starts after (before, when Backward); null from the first row.</summary>
		internal object[] StartValues;

		/// <summary>Whether the page is the rows before StartValues rather than after.</summary>
		internal bool Backward;

		/// <summary>Set by the fetch: no row lies beyond the page in its direction.</summary>
		internal bool AtEnd = true;
	}
}
