using System;
using System.Collections;

namespace App.Data
{
	/// <summary>
	/// A field of a C1DataTable, as the table's users see it.
	/// </summary>
	public class DataField
	{
		private FieldDefinition fieldDef;

		internal DataField(FieldDefinition fieldDef)
		{
			this.fieldDef = fieldDef;
		}

		internal FieldDefinition FieldDef
		{
			get { return fieldDef; }
		}

		/// <summary>The table the field belongs to.</summary>
		public C1DataTable DataTable
		{
			get { return fieldDef.Rowset.DataTable; }
		}

		/// <summary>The position of the field in its table.</summary>
		public int Ordinal
		{
			get { return fieldDef.No; }
		}

		/// <summary>The name of the field.</summary>
		public string Name
		{
			get { return fieldDef.Name; }
		}

		/// <summary>The type of the field's values.</summary>
		public Type DataType
		{
			get { return fieldDef.DataType; }
		}

		public override string ToString()
		{
			return Name;
		}
	}

	/// <summary>
	/// The fields of a C1DataTable, in the order of the rowset's columns.
	/// </summary>
	public class DataFieldCollection : ICollection
	{
		private Rowset rowset;

		internal DataFieldCollection(Rowset rowset)
		{
			this.rowset = rowset;
		}

		public DataField this[int index]
		{
			get { return rowset.Columns[index].Field; }
		}

		public DataField this[string name]
		{
			get
			{
				int index = rowset.Columns.FindColumnIndex(name);
				return index == -1 ? null : rowset.Columns[index].Field;
			}
		}

		public int Count
		{
			get { return rowset.Columns.Count; }
		}

		public bool IsSynchronized
		{
			get { return false; }
		}

		public object SyncRoot
		{
			get { return this; }
		}

		public void CopyTo(Array array, int index)
		{
			for (int i = 0; i < Count; i++)
				array.SetValue(this[i], index + i);
		}

		public IEnumerator GetEnumerator()
		{
			ArrayList list = new ArrayList(Count);
			for (int i = 0; i < Count; i++)
				list.Add(this[i]);
			return list.GetEnumerator();
		}
	}
}
