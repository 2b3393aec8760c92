using System;
using System.ComponentModel;
using System.Data;
using System.Collections;

using App.Data;
using App.Data.SchemaObjects;
using App.Data.InternalImpl;

using Field = App.Data.SchemaObjects.Field;
using TableView = App.Data.SchemaObjects.TableView;

namespace App.Data
{
	/// <summary>
	///		Internal working storage rowset type.
	/// </summary>
	internal class CompositeTableView : Rowset
	{
		//fields
		//---------------------
		ViewRootNode rootNode;

		//functions
		//---------------------
		/// <summary>
		///		Constructor, created by diagram working set, 
		///			not accessible from outside the class.
		///		This function is internal linked.
		/// </summary>
		/// <param name="name">the name of the created rowset object</param>
		/// <param name="entity">the schema entity which this rowset corresponds with</param>
		internal CompositeTableView(string name, App.Data.SchemaObjects.TableView entity):
			base(name, entity)
		{
			//create underlying rowset
			CompositeTableRowset composite = new CompositeTableRowset(this, "_complex_entity_def_" + name, (App.Data.SchemaObjects.CompositeTable)entity.Table);

			//create rowset structure
			rootNode = new ViewRootNode(this, composite, entity);

			//create references
			composite.AddEditLink(rootNode);
		}

		/// <summary>
		/// Creates a new common field.
		/// </summary>
		/// <param name="field">The diagram field</param>
		/// <returns>The new storage field</returns>
		internal FieldDefinition CreateColumnField(App.Data.SchemaObjects.TableViewField field)
		{
			// Creates the column in this view's own storage table.
			FieldDefinition column = new ColumnField(field, AddRefColumn(field.Name, field.Type));
			Columns.AddColumn(column);
			return column;
		}

		/// <summary>
		/// Creates a new normal field.
		/// </summary>
		/// <param name="field">The diagram field</param>
		/// <param name="storageField">The corresponding storage field</param>
		/// <returns>The new unit field</returns>
		internal ChildRelationInfo CreateColumnViewField(App.Data.SchemaObjects.TableViewField field, FieldDefinition storageField)
		{
			// A field of the view maps straight onto the composite rowset through the root node.
			ChildRelationInfo info = new ChildRelationInfo(field, rootNode, storageField.No);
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
				// The view is its own storage.
				return this;
			}
		}

		//overriden internal functions
		//-------------------------------------------------
		internal override void Bind(RowsetSession session, System.Data.DataSet dataSet)
		{
			//pass message out
			CompositeTable.Bind(session, dataSet);

			//call base function
			base.Bind(session, dataSet);

			//set primary key if we can
			CompositeTable.SetStorage(storage);
			ArrayList keyColumns = new ArrayList();
			// One reference column per chain node forms the primary key, so each combination of
			// joined rows can appear only once.
			for(ParentRelationNode node = CompositeTable.RootRelation; node != null; node = node.NextNode())
				keyColumns.Add(storage.Columns[node.Index]);

			if(keyColumns.Count != 0)
				storage.PrimaryKey = (DataColumn[])keyColumns.ToArray(typeof(DataColumn));
		}

		internal override DataItem WrapRow(StorageRow row)
		{
			// data row
			if(row.RowState == DataRowState.Detached)
				storage.Rows.Add(row);

			C1DataRow userRow = rowPrototype.Clone();

			// item
			CompositeTableViewRow item = new CompositeTableViewRow(this, row, userRow);
			userRow.ItemHandle = item;
			Items.Add(item);

			// calling entity rowset to construct corresponding item
			//----------------------------------
			CompositeTable.AddStorageRow(row);

			// done
			return item;
		}

		internal override void OnItemAdded(int index)
		{
			//pass message to composite rowset
			CompositeTable.OnItemAdded(index);
		}

		internal override void ApplyDefaults(int index)
		{
			//pass message to composite rowset
			CompositeTable.ApplyDefaults(index);
			base.ApplyDefaults(index);
		}

		internal override void CommitRow(int index)
		{
			//pass message to composite rowset
			CompositeTable.CommitRow(index);
			// The new row is in the view's storage already; its add ends here, in the view and in
			// the composite rowset, as Rowset.CommitRow ends it for other rowsets.
			((DataItem)items[index]).EndAddNew();
			((DataItem)CompositeTable.Items[index]).EndAddNew();
		}

		internal override void RemoveChild(Rowset child, int index, bool first, bool second)
		{
			// pass to reference record remove logic
			CompositeTable.RemoveChild(child, index, first, second);
		}

		internal override void RemoveStorageAt(int index)
		{
			// pass message to composite rowset
			Items.RemoveSilently(index);
			CompositeTable.RemoveStorageRow(index);
		}

		internal override int IndexInRowset(Rowset target, int index)
		{
			if(target == this)
				return index;

			return CompositeTable.IndexInRowset(target, index);
		}

		internal override void Clear()
		{
			//table construction logic
			base.Clear();

			//composite rowset logic
			CompositeTable.ResetItems();
		}

		internal override void PrepareRows()
		{
			//prevent second call
			if(columnArray != null)
				return;

			// make storage fields
			rootNode.ChildRowset.PrepareRows();
			FieldDefinition[] sourceColumns = rootNode.ChildRowset.ColumnArray;
			if(sourceColumns == null)
				return;

			ChildRelationInfo[] mapped = columns.FindLookups(sourceColumns, null);
			// Every source column has to map to a view field; a partial mapping throws, except
			// when the source has no columns at all.
			if(mapped == null || mapped.Length != sourceColumns.Length)
			{
				if(sourceColumns.Length != 0)
				{
					throw new SchemaException(ErrorMessages.ViewErrFromView + Entity.Name, Entity.Name, typeof(TableView));
				}

				return;
			}

			for(int k = 0; k < mapped.Length; k++)
			{
				if(mapped[k] == null)
				{
					throw new SchemaException(ErrorMessages.ViewErrFromView + Entity.Name, Entity.Name, typeof(TableView));
				}
			}

			columnArray = mapped;
		}

		internal override int FindRowIndex(object[] values)
		{
			return rootNode.ChildRowset.FindRowIndex(values);
		}

		internal override void ReportChanges(Notification notification)
		{
			// get specified navigation field and orginal table of this field
			DataItemHandle handle = notification as DataItemHandle;
			FieldChangeEvent change = notification as FieldChangeEvent;
			DataItem item = handle == null ? null : handle.Item;
			int field = change == null ? -1 : change.Index;
			FieldDefinition column = field == -1 ? null : columns[field];

			// get location
			DataItem compositeItem = item == null ? null : (DataItem)CompositeTable.Items[item.RowIndex];

			// calculate original table info
			FieldDefinition original = null;
			int originalField = -1;
			if(column != null)
			{
				ChildRelationInfo info = column as ChildRelationInfo;
				if(info != null)
				{
					original = info.SourceColumn;
					originalField = original.No;
				}
			}

			// "this" rowset events
			//------------------------------------
			// static rule
			notification.Propagate(this, item, field, ActionPhase.Prepare, true, false);

			// do we need original rowset item?
			if(originalField != -1 || field == -1)
				notification.Propagate(CompositeTable, compositeItem, originalField, ActionPhase.Prepare, true, false); //"original" rowset navigation static rule

			//rowset events
			ReportRelationChanges(notification, item, ActionPhase.Prepare);

			//dynamic item lookup
			notification.Propagate(this, item, field, ActionPhase.Check, true, false);

			//rowset events
			ReportRelationChanges(notification, item, ActionPhase.Perform);

			// do we need to consider orginal table?
			if(originalField != -1 || field == -1)
				notification.Propagate(CompositeTable, compositeItem, originalField, ActionPhase.Perform, true, false); //"current item adding new field" rule

			// consider source rowset's events
			notification.Propagate(this, item, field, ActionPhase.Perform, true, false); //"current item adding new field" rule
		}

		/// <summary>
		/// Reports the notification to the rowsets related to the composite rowset.
		/// </summary>
		private void ReportRelationChanges(Notification notification, DataItem item, ActionPhase phase)
		{
			// rowset events
			if(notification.FieldCount != 0)
			{
				for(int k = 0; k < notification.FieldCount; k++)
				{
					ChildRelationInfo info = notification.GetField(k) as ChildRelationInfo;
					if(info != null)
					{
						// get referencing rowset x field number
						ChildRelationInfo source = info.SourceColumn as ChildRelationInfo;
						if(source != null)
						{
							int field = source.SourceColumn.No;

							int index = item == null ? -1 : source.GetSourceIndex(item.RowIndex);
							DataItem related = index == -1 ? null : (DataItem)source.SourceRowset.Items[index];

							notification.Propagate(source.SourceRowset, related, field, phase, true, false);
						}
					}
				}
			}
				//scan everything
			else
			{
				foreach(ChildRelation link in rootNode.ChildRowset.ChildLinks)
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

		//properties
		//---------------------
		internal CompositeTableRowset CompositeTable
		{
			get
			{
				// The root node always wraps the CompositeTableRowset created in the constructor,
				// so this cast holds.
				return (CompositeTableRowset)rootNode.ChildRowset;
			}
		}

		// view level access control
		internal override bool AllowAddNew
		{
			get
			{
				// Both the view and the composite have to allow the operation.
				return base.AllowAddNew && CompositeTable.AllowAddNew;
			}
		}

		internal override bool AllowDelete
		{
			get
			{
				return base.AllowDelete && CompositeTable.AllowDelete;
			}
		}
	}

	/// <summary>
	/// The complex composite table view row.
	/// </summary>
	public class CompositeTableViewRow : DataItem
	{
		internal CompositeTableViewRow(Rowset rowset, StorageRow storageRow, C1DataRow userRowObj):
			base(rowset, storageRow, userRowObj)
		{
		}
	}
}
