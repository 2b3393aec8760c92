using System;
using System.Collections;
using System.Data;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// A column of a rowset: where its value is stored and how it is read and written.
	/// Columns attach to their rowset when added to its ColumnCollection.
	/// </summary>
	internal abstract class FieldDefinition
	{
		protected Field schemaField;
		protected Rowset rowset;
		protected int no = -1;
		private DataField field;

		protected FieldDefinition(Field schemaField)
		{
			this.schemaField = schemaField;
		}

		/// <summary>The schema field this column is made from.</summary>
		internal Field SchemaField
		{
			get { return schemaField; }
		}

		/// <summary>The position of the column in its rowset.</summary>
		internal int No
		{
			get { return no; }
		}

		/// <summary>The rowset the column is attached to.</summary>
		internal Rowset Rowset
		{
			get { return rowset; }
		}

		/// <summary>The public face of the column in its C1DataTable.</summary>
		internal DataField Field
		{
			get
			{
				if (field == null)
					field = new DataField(this);
				return field;
			}
		}

		internal virtual string Name
		{
			get { return schemaField.Name; }
		}

		internal virtual Type DataType
		{
			get { return schemaField.Type; }
		}

		internal virtual bool ReadOnly
		{
			get { return schemaField.ReadOnly; }
		}

		/// <summary>Whether the field may be left null or empty.</summary>
		internal virtual bool AllowDBNull
		{
			get { return schemaField.EffectiveAllowDbNull; }
		}

		/// <summary>Whether a row may be committed with the field null: also where the server makes the value.</summary>
		internal virtual bool AllowNull
		{
			get
			{
				return AllowDBNull || schemaField.AutoIncrement == AutoIncrementEnum.Server
					|| schemaField.AutoIncrement == AutoIncrementEnum.ClientAndServer;
			}
		}

		internal virtual void Attach(Rowset rowset, int no)
		{
			this.rowset = rowset;
			this.no = no;
		}

		internal virtual void EnsureCache() {}

		internal virtual void VerifyCache() {}

		internal virtual void SetPosition(int position) {}

		/// <summary>The value of the field in the item, in the version asked for.</summary>
		internal abstract object InternalGet(DataItem item, bool callListeners, DataRowVersionEnum version, bool onlyAttachedItems, bool convert);

		/// <summary>Stores the value in the item, with no notices.</summary>
		internal abstract void SetValue(DataItem item, object value);

		/// <summary>The current value of the field in the row at the index.</summary>
		internal object GetValue(int rowIndex)
		{
			return InternalGet((DataItem)rowset.Items[rowIndex], false, DataRowVersionEnum.Current, true, true);
		}

		/// <summary>The error text set on the field of the item; "" for none.</summary>
		internal string GetError(DataItem item)
		{
			ArrayList errors = item.FieldErrors;
			if (errors == null || no >= errors.Count || errors[no] == null)
				return "";
			return (string)errors[no];
		}
	}

	/// <summary>
	/// A column stored in a column of the rowset's storage table.
	/// </summary>
	internal class ColumnField : FieldDefinition
	{
		internal int m_ordinal;
		private ArrayList boundViews;

		internal ColumnField(Field schemaField, int storageColumn) : base(schemaField)
		{
			m_ordinal = storageColumn;
		}

		/// <summary>The ordinal of the storage column that holds the values.</summary>
		internal int StorageColumn
		{
			get { return m_ordinal; }
		}

		internal string ColumnName
		{
			get { return rowset.Storage.Columns[m_ordinal].ColumnName; }
		}

		internal bool IsUnique
		{
			get { return schemaField.Unique; }
		}

		/// <summary>The views that show rows of this column's rowset; null while there are none.</summary>
		internal ArrayList BoundViews
		{
			get { return boundViews; }
		}

		/// <summary>Adds a view whose rows are found by this column's values.</summary>
		internal void AddBoundView(BoundView view)
		{
			if (boundViews == null)
				boundViews = new ArrayList();
			boundViews.Add(view);
		}

		/// <summary>
		/// Reads the storage column; a version the row does not hold gives the current one, or the
		/// original one of a deleted row.
		/// </summary>
		internal override object InternalGet(DataItem item, bool callListeners, DataRowVersionEnum version, bool onlyAttachedItems, bool convert)
		{
			StorageRow row = item.StorageRow;
			DataRowVersion rowVersion = StateMapper.ToDataRowVersion(version);
			if (!row.HasVersion(rowVersion))
				rowVersion = row.RowState == DataRowState.Deleted ? DataRowVersion.Original : DataRowVersion.Default;
			return row[m_ordinal, rowVersion];
		}

		/// <summary>Stores the value; the rowset's change stamp moves on, so the lookups of composites that read it look again.</summary>
		internal override void SetValue(DataItem item, object value)
		{
			item.StorageRow[m_ordinal] = value == null ? DBNull.Value : value;
			rowset.SyncVersion();
		}
	}

	/// <summary>
	/// A column whose values are those of a column of another rowset, reached through a link.
	/// </summary>
	internal class ChildRelationInfo : FieldDefinition
	{
		private ChildRelation link;
		private int sourceNo;

		internal ChildRelationInfo(Field schemaField, ChildRelation link, int sourceNo) : base(schemaField)
		{
			this.link = link;
			this.sourceNo = sourceNo;
		}

		internal ChildRelation Link
		{
			get { return link; }
		}

		/// <summary>The rowset that holds the values.</summary>
		internal Rowset SourceRowset
		{
			get { return link.ChildRowset; }
		}

		/// <summary>The column of the rowset <see cref="SourceRowset"/> that holds the values.</summary>
		internal FieldDefinition SourceColumn
		{
			get { return SourceRowset.Columns[sourceNo]; }
		}

		/// <summary>The index in <see cref="SourceRowset"/> of the row behind the given row of this rowset.</summary>
		internal int GetSourceIndex(int rowIndex)
		{
			return link.GetChildIndex(rowIndex);
		}

		internal override bool AllowDBNull
		{
			get { return SourceColumn.AllowDBNull; }
		}

		/// <summary>The value of the source column in the row behind the item; null where there is no such row.</summary>
		internal override object InternalGet(DataItem item, bool callListeners, DataRowVersionEnum version, bool onlyAttachedItems, bool convert)
		{
			DataItem source = link.FindSlaveItem(item.RowIndex);
			if (source == null)
				return DBNull.Value;
			return SourceColumn.InternalGet(source, callListeners, version, onlyAttachedItems, convert);
		}

		internal override void SetValue(DataItem item, object value)
		{
			DataItem source = link.FindSlaveItem(item.RowIndex);
			if (source != null)
				SourceColumn.SetValue(source, value);
		}
	}
}
