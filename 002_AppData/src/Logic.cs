using System;
using System.Collections;
using System.ComponentModel;

namespace App.Data
{
	/// <summary>
	/// Business logic attached to the rows of a table or of a data set definition: each
	/// callback runs when a row of that table changes. The base does nothing.
	/// </summary>
	public abstract class BaseLogic : Component
	{
		internal virtual void OnPreAddNew(C1DataTable table) {}
		internal virtual void OnPostAddNew(C1DataRow row, C1DataRow parentRow) {}
		internal virtual void OnPreFieldChanged(C1DataRow row, int fieldNo, ref object val) {}
		internal virtual void OnPostFieldChanged(C1DataRow row, int fieldNo, object val, object oldVal) {}
		internal virtual void OnAfterChanges(C1DataRow row) {}
		internal virtual void OnPreBeginEdit(C1DataRow row) {}
		internal virtual void OnPostBeginEdit(C1DataRow row) {}
		internal virtual void OnPreEndEdit(C1DataRow row, bool modified) {}
		internal virtual void OnPostEndEdit(C1DataRow row, bool modified) {}
		internal virtual void OnPreCancelEdit(C1DataRow row) {}
		internal virtual void OnPostCancelEdit(C1DataRow row) {}
		internal virtual void OnPreEndAddNew(C1DataRow row) {}
		internal virtual void OnPostEndAddNew(C1DataRow row) {}
		internal virtual void OnPreFirstChange(C1DataRow row) {}
		internal virtual void OnPostFirstChange(C1DataRow row) {}
		internal virtual void OnPreDelete(C1DataRow row) {}
		internal virtual void OnPostDelete(C1DataRow row, object[] values) {}
	}

	/// <summary>
	/// Business logic of the rows of one schema table.
	/// </summary>
	public class C1TableLogic : BaseLogic
	{
	}

	/// <summary>
	/// Business logic of the rows of a data set definition; it can also supply child and parent rows.
	/// </summary>
	public class C1DataSetLogic : BaseLogic
	{
		internal virtual void OnGetChildRows(C1DataRow row, string relationName, ref ArrayList list) {}

		internal virtual C1DataRow OnGetParentRow(C1DataRow row, string relationName)
		{
			return null;
		}
	}

	/// <summary>
	/// A consumer bound to a C1DataTable (added with C1DataTable.AddSource) that hears of the
	/// table's row changes. The base does nothing.
	/// </summary>
	public abstract class BaseDataTableSource
	{
		/// <summary>Called before a new row is added to the table.</summary>
		internal virtual void yw(C1DataTable table) {}
		internal virtual void NotifyAddNew() {}
		internal virtual void UpdateRowCount() {}
		internal virtual void OnPostAddNew(C1DataRow row, C1DataRow parentRow) {}
		internal virtual void OnPreFieldChanged(C1DataRow row, int fieldNo, ref object val) {}
		internal virtual void OnPostFieldChanged(C1DataRow row, int fieldNo, object val, object oldVal) {}
		internal virtual void OnAfterChanges(C1DataRow row) {}
		internal virtual void OnPreBeginEdit(C1DataRow row) {}
		internal virtual void OnPostBeginEdit(C1DataRow row) {}
		internal virtual void OnPreEndEdit(C1DataRow row, bool modified) {}
		internal virtual void OnPostEndEdit(C1DataRow row, bool modified) {}
		internal virtual void OnPreCancelEdit(C1DataRow row) {}
		internal virtual void OnPostCancelEdit(C1DataRow row) {}
		internal virtual void OnPreEndAddNew(C1DataRow row) {}
		internal virtual void OnPostEndAddNew(C1DataRow row) {}
		internal virtual void OnPreFirstChange(C1DataRow row) {}
		internal virtual void OnPostFirstChange(C1DataRow row) {}
		internal virtual void OnPreDelete(C1DataRow row) {}
		internal virtual void OnPostDelete(C1DataRow row, object[] values) {}
		internal virtual void OnGetChildRows(C1DataRow row, ref ArrayList list, string relationName) {}

		internal virtual C1DataRow OnGetParentRow(C1DataRow row, string relationName)
		{
			return null;
		}
	}
}
