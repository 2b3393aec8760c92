using System;
using System.Collections;
using System.ComponentModel;

namespace App.Data.SchemaObjects
{
	// Represents a collection of TableViewField objects
	[Serializable]
	public class TableViewFieldCollection : CollectionBase
	{
		private TableView _tv;

		// Constructor
		internal TableViewFieldCollection(TableView tableView)
		{
			_tv = tableView;
		}

		// indexer
		public TableViewField this[int index]
		{
			get
			{
				return (TableViewField)List[index];
			}
		}

		// Finds a table view field by its name and returns its index. Returns -1 if not found
		public int IndexOf(string name)
		{
			for (int i=0; i < Count; i++)
			{
				// Matching is exact and case-sensitive, unlike TableFieldCollection; with
				// duplicate names the first match wins.
				if (this[i].Name == name) 
					return i;
			}
			return -1;
		}

		// Finds a table view field object in the collection and returns its index. 
		// Returns -1 if not found
		public int IndexOf(TableViewField tableViewField)
		{
			for (int i = 0; i < Count; i++)
			{
				// Compares by reference, so an equal but distinct field object is reported as
				// absent.
				if (this[i] == tableViewField) 
					return i;
			}
			return -1;
		}

		// Checks if a TableViewField object by its name is present in the collection
		public bool Contains(string name)
		{
			return IndexOf(name) >= 0;
		}

		// this indexer returns an element by its name
		public TableViewField this[string name]
		{
			get
			{
				int idx = IndexOf(name);
				// Returns null rather than throwing when no field has the name.
				return (idx == -1) ? null : this[idx];
			}
		}

		// Adds a TableViewField object to the collection
		public void Add(TableViewField obj)
		{
			List.Add(obj);
		}

		// CopyTo
		public void CopyTo(TableViewField[] array, int index)
		{
			List.CopyTo(array, index);
		}
 
		// insert a TableViewField object to the collection
		public void Insert(int index, TableViewField obj)
		{
			List.Insert(index, obj);
		}
 
		// remove a TableViewField object from the collection
		public void Remove(TableViewField obj)
		{
			List.Remove(obj);
		}

		// returns the parent TableView object
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public TableView TableView
		{
			get
			{
				return _tv;
			}
		}

		// updates the schema on an item adding
		protected override void OnInsertComplete(int index, object value)
		{
			TableViewField f = (TableViewField) value;
			// Runs after CollectionBase has stored the item, for both Add and Insert, so the
			// manager sees it already in the list.
			SchemaManager.OnTableViewFieldAdd(f);
		}
 
		// updates the schema on an item removal
		protected override void OnRemoveComplete(int index, object value)
		{
			TableViewField f = (TableViewField) value;
			SchemaManager.OnTableViewFieldRemove(f);
		}

		// changes the order of fields
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void Swap(int index1, int index2)
		{
			// Assigning through List raises OnSet rather than OnInsert or OnRemove, so no add or
			// remove notification fires; the single schema change below stands in for both moves.
			object tmp = List[index1];
			List[index1] = List[index2];
			List[index2] = tmp;
			// A collection built with a null owner still reorders but notifies nobody.
			if (_tv != null)
				SchemaManager.OnSchemaChange(_tv.DiagramSchema);
		}		
	}
}
