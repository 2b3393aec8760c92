using System;
using System.Collections;
using System.ComponentModel;
using C1.Util.Xml.Serialization;
using App.Data.Design;
using System.Data.Common;
using System.Security;

namespace App.Data.SchemaObjects
{
	// Represents a collection of TableField objects
	[Serializable]
	public class TableFieldCollection : CollectionBase, IMemberTypeEncoder
	{

		private Table _table;
		/// <summary>
		/// Two aliases per type let saved files use either the short tag or the fully qualified
		/// name; lookups by type presumably yield one of them.
		/// </summary>
		private static MemberTypeEncoderHelper _mteh = new MemberTypeEncoderHelper(
			new object[,]{
							 {typeof(DbTableField), "dbtable"}, 
							 {typeof(DbTableField), "C1.Data.DbTableField"}, 
							 {typeof(CompositeTableField), "complex"}, 
							 {typeof(CompositeTableField), "C1.Data.CompositeTableField"}
						 });
		/// <summary>
		/// Provides an internal support for serialization and not the user thread.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string TypeToString(object o)
		{
			return _mteh.TypeToString(o);
		}

		/// <summary>
		///  Provides an internal support for serialization and not the user thread.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public Type StringToType(string str)
		{
			return _mteh.StringToType(str);
		}

		// Constructor
		internal TableFieldCollection(Table table)
		{
			_table = table;
		}

		public int IndexOf(string name)
		{	// case is insignificant
			for(int i=0; i<Count; i++)
			{
				if (String.Compare(this[i].Name, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
					return i;
			}
			return -1;
		}
		
		public int IndexOf(TableField field)
		{
			return List.IndexOf(field);
		}

		// Checks the TableField object if it exists in the collection
		public bool Contains(string name)
		{
			return IndexOf(name) >= 0;
		}

		// this indexer returns an element according to its index 
		public TableField this[int index]
		{
			get
			{
				return (TableField)List[index];
			}
		}

		// this indexer returns an element according to its name
		public TableField this[string name]
		{
			get
			{
				int idx = IndexOf(name);
				return (idx == -1) ? null : this[idx];
			}
		}

		// Adds a DbTableField or a CompositeTableField object into the collection
		public void Add(TableField obj)
		{
			// Ownership is set before the list is changed, so OnInsertComplete hands the manager a
			// field already tied to this table.
			obj.SetOwnerTable(_table);
			List.Add(obj);
		}

		// CopyTo
		public void CopyTo(TableField[] array, int index)
		{
			List.CopyTo(array, index);
		}
 
		// Insert a DbTableField or a CompositeTableField object into the collection
		public void Insert(int index, TableField field)
		{
			field.SetOwnerTable(_table);
			List.Insert(index, field);
		}
 
		// Remove a DbTableField or a CompositeTableField  object from the collection
		public void Remove(TableField obj)
		{
			// Removing does not clear the field's owner table.
			List.Remove(obj);
		}

		/// <summary>
		/// Gets the table that owns the collection.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Table Table
		{
			get
			{
				return _table;
			}
		}

		// updates schema on add element
		protected override void OnInsertComplete(int index, object value)
		{
			TableField f = (TableField) value;
			SchemaManager.OnTableFieldAdd(f);
		}
 
		// updates schema on remove element
		protected override void OnRemoveComplete(int index, object value)
		{
			TableField f = (TableField) value;
			SchemaManager.OnTableFieldRemove(f);
		}

		// updates schema on clear
		protected override void OnClearComplete()
		{
			// Clear raises no per-item removal events, so one notification for the whole table
			// replaces them.
			SchemaManager.OnTableFieldsChange(_table);
		}

		/// <summary>
		/// Same list-level swap as TableViewFieldCollection.Swap: no add or remove events, only one
		/// schema change.
		/// </summary>
		internal void SwapEntries(int index1, int index2)
		{
			object tmpField = List[index1];
			List[index1] = List[index2];
			List[index2] = tmpField;
			if (_table != null)
				SchemaManager.OnSchemaChange(_table.Schema);
		}
	}
}
