using System;
using System.Collections;
using System.ComponentModel;

namespace App.Data
{
	/// <summary>
	/// The bindable list of a rowset's data items: what IListSource.GetList hands to bound
	/// controls. Change notices of the rowset are raised through NotifyListChanged.
	/// </summary>
	internal class ItemList : IBindingList, ITypedList
	{
		private Rowset rowset;
		private ArrayList list = new ArrayList();
		private ListChangedEventHandler listChanged;

		internal ItemList(Rowset rowset)
		{
			this.rowset = rowset;
		}

		public event ListChangedEventHandler ListChanged
		{
			add { listChanged += value; }
			remove { listChanged -= value; }
		}

		public object this[int index]
		{
			get { return list[index]; }
			set { list[index] = value; }
		}

		public int Count
		{
			get { return list.Count; }
		}

		public int Add(object value)
		{
			return list.Add(value);
		}

		public void Clear()
		{
			list.Clear();
		}

		public int IndexOf(object value)
		{
			return list.IndexOf(value);
		}

		public void RemoveAt(int index)
		{
			list.RemoveAt(index);
		}

		/// <summary>
		/// Removes the item at the index without a notice; the rowset raises its own.
		/// </summary>
		internal void RemoveSilently(int index)
		{
			list.RemoveAt(index);
		}

		/// <summary>
		/// Tells bound controls that the whole list has changed.
		/// </summary>
		internal void Reset()
		{
			NotifyListChanged(ChangeSource.None, ListChangedType.Reset, -1);
		}

		internal void NotifyListChanged(ChangeSource source, ListChangedType type, int index)
		{
			ListChangedEventArgs args = new ListChangedEventArgs(type, index);
			if (listChanged != null && rowset.ShouldRaise(args))
				listChanged(this, args);
		}

		/// <summary>
		/// One property per column of the rowset, read and written through the data items, and
		/// one per child relation, whose value is the list of the item's child rows. With list
		/// accessors, the properties of the child rows the last accessor leads to.
		/// </summary>
		public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors)
		{
			if (listAccessors != null && listAccessors.Length != 0)
			{
				RelationPropertyDescriptor child = listAccessors[listAccessors.Length - 1] as RelationPropertyDescriptor;
				if (child != null)
					return child.Relation.ChildRowset.Items.GetItemProperties(null);
			}
			ArrayList properties = new ArrayList();
			foreach (FieldDefinition column in rowset.Columns)
				properties.Add(new ColumnPropertyDescriptor(column));
			foreach (Relation2 relation in rowset.ChildRelations)
				properties.Add(new RelationPropertyDescriptor(relation));
			return new PropertyDescriptorCollection((PropertyDescriptor[])properties.ToArray(typeof(PropertyDescriptor)));
		}

		public string GetListName(PropertyDescriptor[] listAccessors)
		{
			return rowset.TableName;
		}

		public bool Contains(object value) { return list.Contains(value); }
		public void Insert(int index, object value) { list.Insert(index, value); }
		public void Remove(object value) { list.Remove(value); }
		public bool IsFixedSize { get { return false; } }
		public bool IsReadOnly { get { return false; } }
		public void CopyTo(Array array, int index) { list.CopyTo(array, index); }
		public bool IsSynchronized { get { return false; } }
		public object SyncRoot { get { return list.SyncRoot; } }
		public IEnumerator GetEnumerator() { return list.GetEnumerator(); }

		public object AddNew() { return rowset.CreateNewItem(); }
		public bool AllowEdit { get { return !rowset.ReadOnly; } }
		public bool AllowNew { get { return rowset.AllowAddNew; } }
		public bool AllowRemove { get { return rowset.AllowDelete; } }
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

	/// <summary>A column of a rowset as a property of its data items, for bound controls.</summary>
	internal class ColumnPropertyDescriptor : PropertyDescriptor
	{
		private FieldDefinition column;

		internal ColumnPropertyDescriptor(FieldDefinition column) : base(column.Name, null)
		{
			this.column = column;
		}

		public override Type ComponentType
		{
			get { return typeof(DataItem); }
		}

		public override Type PropertyType
		{
			get { return column.DataType; }
		}

		public override bool IsReadOnly
		{
			get { return column.ReadOnly || column.Rowset.ReadOnly; }
		}

		public override object GetValue(object component)
		{
			return ((DataItem)component)[column.No];
		}

		public override void SetValue(object component, object value)
		{
			((DataItem)component)[column.No] = value;
		}

		public override bool CanResetValue(object component)
		{
			return false;
		}

		public override void ResetValue(object component) {}

		public override bool ShouldSerializeValue(object component)
		{
			return false;
		}
	}

	/// <summary>A child relation as a property of the parent's data items: the list of each item's child rows.</summary>
	internal class RelationPropertyDescriptor : PropertyDescriptor
	{
		private Relation2 relation;

		internal RelationPropertyDescriptor(Relation2 relation) : base(relation.RelationName, null)
		{
			this.relation = relation;
		}

		internal Relation2 Relation
		{
			get { return relation; }
		}

		public override Type ComponentType
		{
			get { return typeof(DataItem); }
		}

		public override Type PropertyType
		{
			get { return typeof(IBindingList); }
		}

		public override bool IsReadOnly
		{
			get { return true; }
		}

		/// <summary>The item's list of child rows, made once and kept with the item, read anew on each call.</summary>
		public override object GetValue(object component)
		{
			DataItem item = (DataItem)component;
			string key = BoundView.AttachmentPrefix + relation.RelationName;
			BoundView view = item.FindAttachment(key) as BoundView;
			if (view == null)
			{
				view = new BoundView(item, relation);
				item.AddAttachment(key, view);
			}
			else
				view.Refresh(false);
			return view;
		}

		public override void SetValue(object component, object value)
		{
			throw new NotSupportedException();
		}

		public override bool CanResetValue(object component)
		{
			return false;
		}

		public override void ResetValue(object component) {}

		public override bool ShouldSerializeValue(object component)
		{
			return false;
		}
	}
}
