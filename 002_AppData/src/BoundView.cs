using System;
using System.Collections;
using System.ComponentModel;
using System.Data;

namespace App.Data
{
	/// <summary>
	/// A list of rows bound to controls that shows the child rows of one parent row through a
	/// relation: what a bound control gets for the relation's property of a parent item, kept
	/// attached to that item. It
	/// reads the child rows anew on Refresh, which the parent's key columns ask for when they
	/// change.
	/// </summary>
	internal class BoundView : RowsetAttachment, IBindingList, ITypedList
	{
		/// <summary>The name a view is attached to its parent row under is this and the relation's name.</summary>
		internal const string AttachmentPrefix = "BoundView:";

		private DataItem parentRow;
		private Relation2 relation;
		private ArrayList rows = new ArrayList();
		private ListChangedEventHandler listChanged;

		internal BoundView(DataItem parentRow, Relation2 relation)
		{
			this.parentRow = parentRow;
			this.relation = relation;
			relation.ChildRowset.AddView(this);
			foreach (ColumnField column in KeyColumns())
				column.AddBoundView(this);
			Refresh(false);
		}

		/// <summary>The row whose child rows the view shows.</summary>
		internal DataItem ParentRow
		{
			get { return parentRow; }
		}

		/// <summary>The storage columns of the parent's table that the child rows are found by.</summary>
		private ArrayList KeyColumns()
		{
			ArrayList keys = new ArrayList();
			DataRelation dataRelation = relation is RelationLink ? ((RelationLink)relation).DataRelation
				: relation is RelationMapping ? ((RelationMapping)relation).DataRelation : null;
			if (dataRelation == null)
				return keys;
			foreach (DataColumn[] side in new DataColumn[][] { dataRelation.ParentColumns, dataRelation.ChildColumns })
			{
				foreach (DataColumn column in side)
				{
					Rowset table = ((StorageDataTable)column.Table).Rowset;
					foreach (FieldDefinition field in table.Columns)
					{
						ColumnField columnField = field as ColumnField;
						if (columnField != null && columnField.StorageColumn == column.Ordinal && !keys.Contains(columnField))
							keys.Add(columnField);
					}
				}
			}
			return keys;
		}

		/// <summary>Tells bound controls of a change to the row at the view's row number.</summary>
		internal void FireChangeNotification(ListChangedType changeType, int rowNumber)
		{
			if (listChanged != null)
				listChanged(this, new ListChangedEventArgs(changeType, rowNumber));
		}

		/// <summary>Reads the child rows of the parent row anew; notify tells bound controls to reload.</summary>
		internal void Refresh(bool notify)
		{
			rows.Clear();
			if (!parentRow.IsSuspended && parentRow.Rowset.Items.IndexOf(parentRow) != -1)
			{
				foreach (int index in relation.GetChildIndexes(parentRow.RowIndex))
					rows.Add(relation.ChildRowset.Items[index]);
			}
			if (notify)
				FireChangeNotification(ListChangedType.Reset, -1);
		}

		/// <summary>Ends the pending add-new of the item at the view's row number: it is now one of the child rows.</summary>
		internal void ResetAddNew(DataItem item, int rowNumber)
		{
			Refresh(false);
			FireChangeNotification(ListChangedType.ItemChanged, rows.IndexOf(item));
		}

		/// <summary>A new child row of the parent row: added to the child rowset and given the parent's key.</summary>
		public object AddNew()
		{
			DataItem item = relation.ChildRowset.AddNewItem();
			relation.LinkItems(parentRow, item);
			rows.Add(item);
			if (item.IsAddingNew)
				item.AddPendingAddNew(this, rows.Count - 1);
			FireChangeNotification(ListChangedType.ItemAdded, rows.Count - 1);
			return item;
		}

		public event ListChangedEventHandler ListChanged
		{
			add { listChanged += value; }
			remove { listChanged -= value; }
		}

		public object this[int index]
		{
			get { return rows[index]; }
			set { throw new NotSupportedException(); }
		}

		public int Count
		{
			get { return rows.Count; }
		}

		public void RemoveAt(int index)
		{
			DataItem item = (DataItem)rows[index];
			item.Delete();
			Refresh(true);
		}

		public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors)
		{
			return relation.ChildRowset.Items.GetItemProperties(listAccessors);
		}

		public string GetListName(PropertyDescriptor[] listAccessors)
		{
			return relation.RelationName;
		}

		public int Add(object value) { throw new NotSupportedException(); }
		public void Clear() { throw new NotSupportedException(); }
		public void Insert(int index, object value) { throw new NotSupportedException(); }
		public void Remove(object value) { RemoveAt(rows.IndexOf(value)); }
		public bool Contains(object value) { return rows.Contains(value); }
		public int IndexOf(object value) { return rows.IndexOf(value); }
		public bool IsFixedSize { get { return false; } }
		public bool IsReadOnly { get { return relation.ChildRowset.ReadOnly; } }
		public void CopyTo(Array array, int index) { rows.CopyTo(array, index); }
		public bool IsSynchronized { get { return false; } }
		public object SyncRoot { get { return rows.SyncRoot; } }
		public IEnumerator GetEnumerator() { return rows.GetEnumerator(); }
		public bool AllowEdit { get { return !relation.ChildRowset.ReadOnly; } }
		public bool AllowNew { get { return relation.ChildRowset.AllowAddNew; } }
		public bool AllowRemove { get { return relation.ChildRowset.AllowDelete; } }
		public bool SupportsChangeNotification { get { return true; } }
		public bool SupportsSearching { get { return false; } }
		public bool SupportsSorting { get { return false; } }
		public bool IsSorted { get { return false; } }
		public PropertyDescriptor SortProperty { get { return null; } }
		public ListSortDirection SortDirection { get { return ListSortDirection.Ascending; } }
		public void AddIndex(PropertyDescriptor property) {}
		public void RemoveIndex(PropertyDescriptor property) {}
		public void ApplySort(PropertyDescriptor property, ListSortDirection direction) { throw new NotSupportedException(); }
		public void RemoveSort() { throw new NotSupportedException(); }
		public int Find(PropertyDescriptor property, object key) { throw new NotSupportedException(); }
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
