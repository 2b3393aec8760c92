using System;
using System.ComponentModel;

namespace App.Data
{
	/// <summary>
	/// A list of rows bound to controls that shows the child rows of one parent row
	/// (C1DataRow.GetChildRows): told when the rows it shows change.
	/// </summary>
	internal class BoundView
	{
		private DataItem parentRow;

		/// <summary>The row whose child rows the view shows.</summary>
		internal DataItem ParentRow
		{
			get { return parentRow; }
		}

		internal void FireChangeNotification(ListChangedType changeType, int rowNumber)
		{
			throw new NotImplementedException();
		}

		internal void Refresh(bool notify)
		{
			throw new NotImplementedException();
		}

		/// <summary>Ends the pending add-new of the item at the view's row number.</summary>
		internal void ResetAddNew(DataItem item, int rowNumber)
		{
			throw new NotImplementedException();
		}
	}

	/// <summary>
	/// A named object attached to a data item that listens to its events.
	/// </summary>
	internal class RowsetAttachment
	{
		/// <summary>Detaches the object's event handlers; the base has none.</summary>
		internal virtual void ClearEvents()
		{
		}
	}
}
