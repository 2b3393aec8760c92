using System;
using System.Collections;
using System.ComponentModel;

namespace App.Data
{
	/// <summary>
	/// A link from a rowset to the rowset whose rows its own rows read (ChildRowset): each row
	/// of the owner maps to a row of ChildRowset through GetChildIndex. Rowsets keep such links
	/// as child links, and the rowsets they point at keep them as edit links.
	/// </summary>
	internal abstract class ChildRelation
	{
		protected Rowset childRowset;

		protected ChildRelation(Rowset childRowset)
		{
			this.childRowset = childRowset;
		}

		/// <summary>The rowset the link points at.</summary>
		internal Rowset ChildRowset
		{
			get { return childRowset; }
		}

		internal virtual bool Required
		{
			get { return false; }
		}

		/// <summary>Whether changes reached through this link are kept from bound controls.</summary>
		internal virtual bool IsHidden
		{
			get { return false; }
		}

		/// <summary>The index in ChildRowset of the row behind the owner's row, or -1.</summary>
		internal virtual int GetChildIndex(int rowIndex)
		{
			return -1;
		}

		/// <summary>The item of ChildRowset behind the owner's row, or null.</summary>
		internal DataItem FindSlaveItem(int rowIndex)
		{
			int index = GetChildIndex(rowIndex);
			return index == -1 ? null : (DataItem)childRowset.Items[index];
		}

		/// <summary>The item that foreignRelation reaches from the owner's item, through this link and the links beyond it.</summary>
		internal virtual DataItem FindForeignItem(DataItem item, ChildRelation foreignRelation)
		{
			DataItem slave = FindSlaveItem(item.RowIndex);
			if (this == foreignRelation || slave == null)
				return slave;
			return slave.FindRelatedItem(foreignRelation);
		}

		/// <summary>Whether the owner's field is read through this link from a field that foreignRelation reaches.</summary>
		internal virtual bool IsRelatedChange(DataItem item, ChildRelation foreignRelation, int field)
		{
			ChildRelationInfo column = item.Rowset.Columns[field] as ChildRelationInfo;
			if (column == null || column.Link != this)
				return false;
			if (this == foreignRelation)
				return true;
			DataItem slave = FindSlaveItem(item.RowIndex);
			return slave != null && slave.CanCascadeField(foreignRelation, column.SourceColumn.No);
		}

		/// <summary>Whether a row of the owner refers to the item of ChildRowset.</summary>
		internal virtual bool HasReferenceTo(DataItem item)
		{
			return false;
		}

		/// <summary>Whether a row of ChildRowset has changes not yet accepted.</summary>
		internal virtual bool HasChanges()
		{
			foreach (DataItem item in childRowset.Items)
			{
				if (item.HasChanges)
					return true;
			}
			return false;
		}

		/// <summary>Tells the link the owner's current row; the links made here keep no position.</summary>
		internal virtual void SetPosition(int position)
		{
		}

		/// <summary>Forgets what the link keeps of the owner's rows; the links made here read them anew each time.</summary>
		internal virtual void Reset()
		{
		}

		/// <summary>Gives a new row of the owner the row it stands on; a link that keeps no reference has nothing to give.</summary>
		internal virtual void AttachRow(StorageRow row)
		{
		}

		/// <summary>Whether the link takes the notification as the first in its chain; a plain link does.</summary>
		internal virtual bool IsTopLevelFor(Notification notification)
		{
			return true;
		}

		/// <summary>The notice a change of ChildRowset makes for the owner, or null; a link that keeps no reference passes none on.</summary>
		internal virtual ChangeRequest TranslateChange(ChangeRequest request)
		{
			return null;
		}

		/// <summary>Whether the row may be moved onto this link at the index; a plain link takes it.</summary>
		internal virtual bool CanAcceptRow(DataItem item, ChildRelation relation, int index)
		{
			return true;
		}

		/// <summary>Forgets the row the owner's item refers to; true if it referred to one. A link that keeps no reference forgets nothing.</summary>
		internal virtual bool ResetKeys(DataItem item)
		{
			return false;
		}

		/// <summary>Forgets the row the owner's storage row refers to.</summary>
		internal virtual void ResetRowKeys(StorageRow row)
		{
		}

		/// <summary>Brings the cached child index of one owner row, or of all rows for -1, up to date; the base caches none.</summary>
		internal virtual void RefreshCachedIndex(int rowIndex)
		{
		}
	}

	/// <summary>
	/// A child relation whose owner rowset (OwnerRowset) stores, in its column Index, the position of the
	/// row of ChildRowset that each of its rows refers to.
	/// </summary>
	internal class RowsetReference : ChildRelation
	{
		/// <summary>The owner rowset, whose rows hold the references.</summary>
		internal Rowset OwnerRowset;
		/// <summary>The ordinal of the owner's storage column that holds the referenced positions.</summary>
		internal int Index;

		internal RowsetReference(Rowset ownerRowset, Rowset referencedRowset, int index) : base(referencedRowset)
		{
			OwnerRowset = ownerRowset;
			Index = index;
			ownerRowset.ChildLinks.Add(this);
		}

		internal override int GetChildIndex(int rowIndex)
		{
			if (rowIndex < 0 || rowIndex >= OwnerRowset.Items.Count)
				return -1;
			// A new row whose referenced new row was cancelled first refers past the end of ChildRowset.
			int index = ReadIndex(((DataItem)OwnerRowset.Items[rowIndex]).StorageRow, Index);
			return index < childRowset.Items.Count ? index : -1;
		}

		/// <summary>The row position kept in the column of the storage row (its original value once deleted), or -1.</summary>
		internal static int ReadIndex(StorageRow row, int column)
		{
			object value = row.RowState == System.Data.DataRowState.Deleted
				? row[column, System.Data.DataRowVersion.Original] : row[column];
			return value == DBNull.Value ? -1 : Convert.ToInt32(value);
		}

		/// <summary>A change of a row of ChildRowset becomes a change of the first owner row referring to it; a change of the whole list, a reload.</summary>
		internal override ChangeRequest TranslateChange(ChangeRequest request)
		{
			if (request.Item == null)
				return new ChangeRequest(OwnerRowset, null, ChangeSource.Related, ListChangedType.Reset, request.OriginRowset, request.OriginItem, request.Field, request.Relation);
			for (int i = 0; i < OwnerRowset.Items.Count; i++)
			{
				if (GetChildIndex(i) == request.Item.RowIndex)
					return new ChangeRequest(OwnerRowset, (DataItem)OwnerRowset.Items[i], ChangeSource.Related, request.Type, request.OriginRowset, request.OriginItem, request.Field, request.Relation);
			}
			return null;
		}

		internal override bool ResetKeys(DataItem item)
		{
			if (GetChildIndex(item.RowIndex) == -1)
				return false;
			ResetRowKeys(item.StorageRow);
			return true;
		}

		internal override void ResetRowKeys(StorageRow row)
		{
			row[Index] = DBNull.Value;
		}

		internal override bool HasReferenceTo(DataItem item)
		{
			if (item.Rowset != childRowset)
				return false;
			for (int i = 0; i < OwnerRowset.Items.Count; i++)
			{
				if (GetChildIndex(i) == item.RowIndex)
					return true;
			}
			return false;
		}
	}

	/// <summary>
	/// The link between a table view rowset and the simple rowset that holds its rows.
	/// </summary>
	internal class ViewLink : RowsetReference
	{
		private App.Data.SchemaObjects.TableView entity;

		internal ViewLink(SimpleTableView view, SimpleTable2 simpleEntity, App.Data.SchemaObjects.TableView entity, int index)
			: base(view, simpleEntity, index)
		{
			this.entity = entity;
		}

		/// <summary>The view rowset.</summary>
		internal SimpleTableView ViewRowset
		{
			get { return (SimpleTableView)OwnerRowset; }
		}

		/// <summary>The simple rowset behind the view.</summary>
		internal SimpleTable2 SimpleEntity
		{
			get { return (SimpleTable2)childRowset; }
		}

		/// <summary>The index in the simple rowset of the given view row.</summary>
		internal int ToSimpleIndex(int viewIndex)
		{
			return GetChildIndex(viewIndex);
		}

		/// <summary>A new row of the view stands on a new row of the table.</summary>
		internal override void AttachRow(StorageRow row)
		{
			row[Index] = childRowset.AddNewItem().RowIndex;
		}

		/// <summary>Every row of the view stands on a row of the table.</summary>
		internal override bool Required
		{
			get { return true; }
		}

		/// <summary>The index in the view of the given simple rowset row, or -1.</summary>
		internal int FromSimpleIndex(int simpleIndex)
		{
			if (simpleIndex == -1)
				return -1;
			for (int i = 0; i < OwnerRowset.Items.Count; i++)
			{
				if (GetChildIndex(i) == simpleIndex)
					return i;
			}
			return -1;
		}
	}

	/// <summary>
	/// A link whose referenced row may be absent.
	/// </summary>
	internal class OptionalLink : ChildRelation
	{
		internal OptionalLink(Rowset childRowset) : base(childRowset)
		{
		}
	}
}
