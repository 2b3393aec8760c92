using System;
using System.Collections;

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
			throw new NotImplementedException();
		}

		/// <summary>The item of ChildRowset behind the owner's row, or null.</summary>
		internal DataItem FindSlaveItem(int rowIndex)
		{
			int index = GetChildIndex(rowIndex);
			return index == -1 ? null : (DataItem)childRowset.Items[index];
		}

		internal virtual DataItem FindForeignItem(DataItem item, ChildRelation foreignRelation)
		{
			throw new NotImplementedException();
		}

		internal virtual bool IsRelatedChange(DataItem item, ChildRelation foreignRelation, int field)
		{
			throw new NotImplementedException();
		}

		internal virtual bool HasReferenceTo(DataItem item)
		{
			throw new NotImplementedException();
		}

		internal virtual bool HasChanges()
		{
			throw new NotImplementedException();
		}

		internal virtual void SetPosition(int position)
		{
			throw new NotImplementedException();
		}

		internal virtual void Reset()
		{
			throw new NotImplementedException();
		}

		internal virtual void AttachRow(StorageRow row)
		{
			throw new NotImplementedException();
		}

		internal virtual bool IsTopLevelFor(Notification notification)
		{
			throw new NotImplementedException();
		}

		internal virtual ChangeRequest TranslateChange(ChangeRequest request)
		{
			throw new NotImplementedException();
		}

		internal virtual bool CanAcceptRow(DataItem item, ChildRelation relation, int index)
		{
			throw new NotImplementedException();
		}

		internal virtual bool ResetKeys(DataItem item)
		{
			throw new NotImplementedException();
		}

		internal virtual void ResetRowKeys(StorageRow row)
		{
			throw new NotImplementedException();
		}

		/// <summary>Brings the cached child index of one owner row, or of all rows for -1, up to date.</summary>
		internal virtual void __n5371e1a064f3cfff62decbc1(int rowIndex)
		{
			throw new NotImplementedException();
		}
	}

	/// <summary>
	/// A child relation whose owner rowset dvr stores, in its column Index, the position of the
	/// row of ChildRowset that each of its rows refers to.
	/// </summary>
	internal class RowsetReference : ChildRelation
	{
		/// <summary>The owner rowset, whose rows hold the references.</summary>
		internal Rowset dvr;
		/// <summary>The ordinal of the owner's storage column that holds the referenced positions.</summary>
		internal int Index;

		internal RowsetReference(Rowset ownerRowset, Rowset referencedRowset, int index) : base(referencedRowset)
		{
			dvr = ownerRowset;
			Index = index;
		}

		internal override int GetChildIndex(int rowIndex)
		{
			throw new NotImplementedException();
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
			get { return (SimpleTableView)dvr; }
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

		/// <summary>The index in the view of the given simple rowset row, or -1.</summary>
		internal int FromSimpleIndex(int simpleIndex)
		{
			throw new NotImplementedException();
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
