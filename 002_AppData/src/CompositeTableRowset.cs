using System;
using Microsoft.Win32;
using System.Data;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;

using App.Data;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

using Field = App.Data.SchemaObjects.Field;
using Table = App.Data.SchemaObjects.Table;
using TableView = App.Data.SchemaObjects.TableView;
using DataTable = System.Data.DataTable;

namespace App.Data
{
	/// <summary>
	/// Rowset made by joining several tables along a chain of parent relation nodes that starts at
	/// rootRelation; its rows are mirrored from the CompositeTableView that owns it.
	/// </summary>
	internal class CompositeTableRowset : Rowset
	{
		//--------------------
		//fields
		//--------------------
		//------------------------------------
		CompositeTableView view;
		ParentRelationNode rootRelation;
		/// <summary>
		/// Set in Bind when the rowset of the leaf relation also appears earlier in the chain;
		/// while it is set, AllowDelete always returns false.
		/// </summary>
		bool leafRowsetRepeated;

		//--------------------
		//functions
		//--------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="complexDiagramEntity">the corresponding entity in a diagram</param>
		/// <param name="name">the name of the constructed rowset object</param>
		/// <param name="entity">the corresponding entity in a schema</param>
		internal CompositeTableRowset(CompositeTableView complexDiagramEntity, string name, App.Data.SchemaObjects.CompositeTable entity):
			base(name, entity)
		{
			view = complexDiagramEntity;
		}

		/// <summary>
		/// Creates an instance of the RowsetRef that points to the specified referencing table.
		/// This function is called as the result of the free-style joining operation.
		/// </summary>
		/// <param name="table">the referencing rowset</param>
		/// <param name="parent">the relation node the new node is attached to</param>
		/// <param name="tableView">the schema table view</param>
		/// <param name="relation">the data relation object that defines linked fields of parent and referencing rowsets</param>
		/// <param name="name">the name of the relation</param>
		/// <returns>the joined RowsetRef instance</returns>
		internal ParentRelationNode CreateRootRelation(SimpleTable2 table, RelationNode parent, App.Data.SchemaObjects.TableView tableView, System.Data.DataRelation relation, string name)
		{
			// the rowset is being defined for the first time
			if(rootRelation == null)
			{
				// The first call makes the chain root and ignores the parent argument; later calls
				// hang the new node under parent.
				rootRelation = new ParentRelationNode(this, table, tableView, view.AddAutoRefColumn(IntType), relation, name);
				table.AddEditLink(rootRelation);

				return rootRelation;
			}

				// exact the same kind of rowset
			else
			{
				ParentRelationNode node = new ParentRelationNode(this, table, tableView, view.AddAutoRefColumn(IntType), relation, name);
				parent.AddChild(node);

				table.AddEditLink(node);

				return node;
			}
		}

		/// <summary>
		/// Creates an instance of the RowsetRef that points to the specified referencing table (second version).
		/// This function is called as the result of the free-style joining operation.
		/// </summary>
		/// <param name="table">the referencing rowset</param>
		/// <param name="parent">the relation node the new node is attached to</param>
		/// <param name="tableView">the schema table view</param>
		/// <param name="relation">the data relation object that defines linked fields of parent and referencing rowsets</param>
		/// <param name="name">the name of the relation</param>
		/// <returns>the joined RowsetRef instance</returns>
		internal TimestampRelationNode CreateDualRelation(SimpleTable2 table, RelationNode parent, App.Data.SchemaObjects.TableView tableView, System.Data.DataRelation relation, string name)
		{
			// A dual relation adds two reference columns to the view, one of IntType and one of
			// LongType, unlike a parent relation, which adds only one.
			TimestampRelationNode node = new TimestampRelationNode(this, table, tableView, view.AddAutoRefColumn(IntType), view.AddAutoRefColumn(LongType), relation, name);
			parent.AddChild(node);

			table.AddEditLink(node);

			return node;
		}

		/// <summary>
		/// Creates a new common field.
		/// </summary>
		/// <param name="field">The diagram field</param>
		/// <returns>The new storage field</returns>
		internal FieldDefinition CreateField(App.Data.SchemaObjects.TableField field)
		{
			// The column is added to the owning view's storage, not to this rowset; the view keeps
			// the actual values.
			FieldDefinition column = new ColumnField(field, view.AddRefColumn(field.Name, field.Type));
			Columns.AddColumn(column);
			return column;
		}

		/// <summary>
		/// Creates a new normal field.
		/// </summary>
		/// <param name="field">The diagram field</param>
		/// <param name="storageField">The corresponding storage field</param>
		/// <param name="link">The relation the field belongs to</param>
		/// <returns>The new unit field</returns>
		internal ChildRelationInfo CreateViewField(App.Data.SchemaObjects.TableField field, FieldDefinition storageField, ChildRelation link)
		{
			RelationNode node = link as RelationNode;

			// When no relation node is given, the field is looked up from the root relation using
			// the storage field.
			if(node == null)
				node = rootRelation.FindNodeFor(storageField.Rowset);

			ChildRelationInfo info = new ChildRelationInfo(field, node, storageField.No);
			Columns.AddColumn(info);
			return info;
		}

		//properties overloading
		//-------------------------------------------------
		/// <summary>
		///		Gets the working storage rowset that this object points to.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override Rowset StorageRowset
		{
			get
			{
				// Storage lives in the owning view, so callers that want the storage rowset are
				// sent there.
				return view;
			}
		}

		internal override void Bind(RowsetSession session, System.Data.DataSet dataSet)
		{
			base.Bind(session, dataSet);

			// LeafRelation is null when no root relation exists, and leaf.ChildRowset would then throw;
			// Bind therefore expects at least one relation to have been created.
			ParentRelationNode leaf = LeafRelation();
			// The loop stops before the leaf node itself, so only earlier nodes are compared with
			// the leaf's rowset.
			for(ParentRelationNode node = rootRelation; node != null && node.NextNode() != null; node = node.NextNode())
				if(node.ChildRowset == leaf.ChildRowset)
					leafRowsetRepeated = true;
		}

		//overriden internal functions
		//-------------------------------------------------
		internal override DataItem WrapRow(StorageRow row)
		{
			// Items are never wrapped here; the view creates them through AddStorageRow when it
			// wraps its own rows.
			return null;
		}

		internal override void OnItemAdded(int index)
		{
			// Values are pushed along the relation chain before the item is flagged as new.
			rootRelation.PropagateValues(index, null);

			DataItem item = (DataItem)items[index];
			item.IsAddingNew = true;
		}

		internal override void CommitRow(int index)
		{
			rootRelation.ResolveChildRow(index, null);
		}

		internal override void RemoveChild(Rowset child, int index, bool first, bool second)
		{
			LeafRelation().ReloadParentRow(child, index, first, second);
		}

		internal override void RemoveStorageAt(int index)
		{
			view.RemoveStorageAt(index);
		}

		/// <summary>
		/// Row positions must move in the view too, or rows in the two rowsets would stop matching
		/// by index.
		/// </summary>
		internal override void SetRowIndex(int oldIndex, int newIndex)
		{
			base.SetRowIndex(oldIndex, newIndex);
			view.SetRowIndex(oldIndex, newIndex);
		}

		internal override int IndexInRowset(Rowset target, int index)
		{
			if(target == this)
				return index;

			RelationNode node = FindRelationFor(target);
			if(node == null)
				return -1;

			// Returns -1 when target is neither this rowset nor reachable through the relation
			// tree.
			return node.GetChildIndex(index);
		}

		internal override void PrepareRows()
		{
			//prevent second call
			if(columnArray != null)
				return;

			//table fields
			//------------------------------------
			ArrayList list = new ArrayList();
			
			// Columns are gathered in chain order, so the root table's columns come first;
			// FindRowIndex depends on that order.
			for(ParentRelationNode node = rootRelation; node != null; node = node.NextNode())
			{
				node.ChildRowset.PrepareRows();
				FieldDefinition[] sourceColumns = node.ChildRowset.ColumnArray;
				// If any joined rowset has no columns yet, columnArray stays null, so the next
				// call tries again.
				if(sourceColumns == null)
					return;

				ChildRelationInfo[] mapped = columns.FindLookups(sourceColumns, node);
				if(mapped != null)
				{
					for(int i = 0; i < mapped.Length; i++)
					{
						if(mapped[i] != null)
							list.Add(mapped[i]);
					}
				}
			}

			// Nothing was mapped, so columnArray stays null and the method can run again later.
			if(list.Count == 0)
				return;

			//assign everything to data table
			columnArray = new FieldDefinition[list.Count];
			for(int k = 0; k < list.Count; k++)
				columnArray[k] = (FieldDefinition)list[k];
		}

		internal override int FindRowIndex(object[] values)
		{
			// check input values
			FieldDefinition[] allColumns = ColumnArray;
			if(allColumns == null || allColumns.Length == 0)
				return -1;

			// make input value array for simple rowset
			SimpleTable2 table = (SimpleTable2)rootRelation.ChildRowset;
			FieldDefinition[] keyColumns = table.ColumnArray;
			if(keyColumns == null || keyColumns.Length == 0)
				return -1;
			// The leading values are taken as the root table's key, one per root column; values
			// must hold at least as many entries as ColumnArray.
			object[] keyValues = new object[keyColumns.Length];
			int k;
			for(k = 0; k < keyColumns.Length; k++)
				keyValues[k] = values[k];

			// get the index of the located item in simple rowset
			int tableIndex = table.FindRowIndex(keyValues);
			if(tableIndex == -1)
				return -1;

			// combine children indexes
			ArrayList candidates = new ArrayList();
			// A single root row can match several joined rows, so every candidate is collected and
			// checked.
			rootRelation.CollectReferringRows(candidates, tableIndex);
			if(candidates.Count == 0)
				return -1;

			// validate all located rows
			for(int t = 0; t < candidates.Count; t++)
			{
				int rowIndex = (int)candidates[t];
				bool match = true;
				// Key columns already matched when the root row was found, so only the remaining
				// columns are compared.
				for(int col = keyColumns.Length; match && col < allColumns.Length; col++)
				{
					// Equals is called on the stored value, so a null in a compared column would
					// throw.
					if(!allColumns[col].GetValue(rowIndex).Equals(values[col]))
						match = false;
				}

				//yep, we found right values now
				if(match)
					return rowIndex;
			}

			return -1;
		}

		internal override void ReportChanges(Notification notification)
		{
			// get specified navigation field and orginal table of this field
			DataItemHandle handle = notification as DataItemHandle;
			FieldChangeEvent change = notification as FieldChangeEvent;
			DataItem item = handle == null ? null : handle.Item;
			int field = change == null ? -1 : change.Index;
			if (field != -1) {
				FieldDefinition column = columns[field];
			}

			// static rule
			notification.Propagate(this, item, field, ActionPhase.Prepare, true, false);
			ReportRelationChanges(notification, item, ActionPhase.Prepare);

			// dynamic item lookup
			notification.Propagate(this, item, field, ActionPhase.Check, true, false);
			ReportRelationChanges(notification, item, ActionPhase.Perform);

			// current item adding new
			notification.Propagate(this, item, field, ActionPhase.Perform, true, false);
		}

		/// <summary>
		/// Reports the notification to the rowsets related to this rowset.
		/// </summary>
		private void ReportRelationChanges(Notification notification, DataItem item, ActionPhase phase)
		{
			// rowset events
			if(notification.FieldCount != 0)
			{
				for(int k = 0; k < notification.FieldCount; k++)
				{
					// When the notice names fields, only those mapped through a relation are
					// forwarded, with the field number of the source table.
					ChildRelationInfo info = notification.GetField(k) as ChildRelationInfo;
					if(info != null)
					{
						int field = info.SourceColumn.No;

						int index = item == null ? -1 : info.GetSourceIndex(item.RowIndex);
						DataItem related = index == -1 ? null : (DataItem)info.SourceRowset.Items[index];

						notification.Propagate(info.SourceRowset, related, field, phase, true, false);
					}
				}
			}
				//scan everything
			else
			{
				// When no fields are named, every relation link the notice accepts is told, with
				// field -1.
				foreach(ChildRelation link in childLinks)
				{
					if(link is RelationNode && notification.PassesThrough(link))
					{
						int index = item == null ? -1 : link.GetChildIndex(item.RowIndex);
						DataItem related = index == -1 ? null : (DataItem)link.ChildRowset.Items[index];

						notification.Propagate(link.ChildRowset, related, -1, phase, true, false);
					}
				}
			}
		}

		internal void AddStorageRow(StorageRow storageRow)
		{
			// Each composite row gets its own copy of the row prototype, which is linked back to
			// it.
			C1DataRow userRow = rowPrototype.Clone();

			// item
			CompositeTableRow row = new CompositeTableRow(this, storageRow, userRow);
			userRow.ItemHandle = row;
			Items.Add(row);
		}

		internal void RemoveStorageRow(int index)
		{
			// Keeps the index aligned with the view, which removes its item at the same position.
			Items.RemoveSilently(index);
		}

		/// <summary>
		/// Walks to the end of the chain; returns null when no root relation exists.
		/// </summary>
		internal ParentRelationNode LeafRelation()
		{
			ParentRelationNode leaf = null;
			for(ParentRelationNode node = rootRelation; node != null; node = node.NextNode())
				leaf = node;

			return leaf;
		}

		internal RelationNode FindRelationFor(Rowset target)
		{
			return FindRelationIn(rootRelation, target);
		}

		internal RelationNode FindRelationIn(RelationNode node, Rowset target)
		{
			// Depth-first search; the first match found in child order is returned.
			if(node.ChildRowset == target)
				return node;

			for(int k = 0; k < node.ChildCount; k++)
			{
				RelationNode child = node.GetChild(k);
				RelationNode found = FindRelationIn(child, target);
				if(found != null)
					return found;
			}

			return null;
		}

		internal CompositeTableView View
		{
			get
			{
				return view;
			}
		}

		internal ParentRelationNode RootRelation
		{
			get
			{
				return rootRelation;
			}
		}

		internal override bool AllowAddNew
		{
			get
			{
				if(!base.AllowAddNew)
					return false;

				// Adding and deleting are allowed only as far as the leaf relation permits.
				return LeafRelation().AllowAddDelete;
			}
		}

		internal override bool AllowDelete
		{
			get
			{
				if(!base.AllowDelete)
					return false;
				// When the leaf table repeats in the chain, deleting a row could affect more than
				// one position in the join.
				if(leafRowsetRepeated)
					return false;

				return LeafRelation().AllowAddDelete;
			}
		}
	}

	/// <summary>
	/// The complex composite table row.
	/// </summary>
	public class CompositeTableRow : DataItem
	{
		internal CompositeTableRow(Rowset rowset, StorageRow storageRow, C1DataRow userRowObj):
			base(rowset, storageRow, userRowObj)
		{
		}
	}
}
