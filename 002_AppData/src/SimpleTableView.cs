/*
 * Exposes a view over a SimpleTable2 as its own rowset. Its columns are reference columns for view
 * fields and lookup columns mapped to columns of the base table. A ViewLink translates view row
 * indices to base table indices and back. Row removal, key lookup and key preparation are
 * delegated to the base table through that translation. Change notifications are interleaved
 * between the view and the base table in several phases.
 */
using System;
using System.ComponentModel;
using System.Data;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
  internal class SimpleTableView : Rowset 
  {
    ViewLink m_viewExtension;

    internal SimpleTableView(SimpleTable2 simpleEntity, string name, SchemaObjects.TableView entity) : base (name, entity) 
    {
        // The ViewLink gets an automatic int reference column and is registered as an edit link of
        // the base table.
        m_viewExtension = new ViewLink(this, simpleEntity, entity, AddAutoRefColumn(Rowset.IntType));
        simpleEntity.AddEditLink(m_viewExtension);
    }

	/// <summary>
	/// Explicitly connects underlying storage fields to the view
	/// </summary>
	internal FieldDefinition AddViewField(TableViewField viewField)
	{
	  FieldDefinition field = new ColumnField(viewField, AddRefColumn(viewField.Name, viewField.Type));
	  Columns.AddColumn(field);
	  return field;
	}

	internal ChildRelationInfo AddRelatedField(TableViewField vf, ColumnField column)
	{
	  ChildRelationInfo field = new ChildRelationInfo(vf, m_viewExtension, column.No);
	  Columns.AddColumn(field);
	  return field;
	}

    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public override Rowset StorageRowset
    {
        get { return this; }
    }

	internal override void Bind(RowsetSession session, System.Data.DataSet dataSet)
	{
		base.Bind(session, dataSet);
	}

	/// <summary>
	/// A detached storage row is first added to the storage table. The user row is cloned from the
	/// prototype and linked back to the item before the item is appended to Items.
	/// </summary>
	internal override DataItem WrapRow(StorageRow row)
	{
		if (row.RowState == System.Data.DataRowState.Detached)
            storage.Rows.Add(row);
		C1DataRow udr = rowPrototype.Clone();
		SimpleTableViewRow item = new SimpleTableViewRow(this, row, udr);
		udr.ItemHandle = item;
		Items.Add(item);
		return item;
	}

	internal override void RemoveStorageAt(int Index)
	{
		this.Items.RemoveAt(Index);
	}

	/// <summary>
	/// The view index is converted to the base table's index, and the base table performs the
	/// removal.
	/// </summary>
	internal override void RemoveChild(Rowset rowset, int no, bool hasMoveCommand, bool priorityToProtocol)
	{
        int simpleNo = m_viewExtension.ToSimpleIndex(no);
		m_viewExtension.SimpleEntity.RemoveChild(rowset, simpleNo, hasMoveCommand, priorityToProtocol);
	}

	/// <summary>
	/// Any rowset other than this view or its base table gets -1.
	/// </summary>
	internal override int IndexInRowset(Rowset rowset, int no)
	{
		if (rowset == this)
			return no;
		if (rowset == m_viewExtension.SimpleEntity)
            return m_viewExtension.ToSimpleIndex(no);
		return -1;
	}

	/// <summary>
	/// Computed once. The view's key columns are the lookup columns matching the base table's key
	/// columns. If the base table has keys and any of them lacks a matching lookup, a
	/// SchemaException is thrown. A base table without keys leaves the view without keys.
	/// </summary>
	internal override void PrepareRows()
	{
		if (columnArray != null)
			return;

		m_viewExtension.SimpleEntity.PrepareRows();
        FieldDefinition[] pks = m_viewExtension.SimpleEntity.ColumnArray;
		if (pks==null)
			return;
		ChildRelationInfo[] vPks = columns.FindLookups(pks, null);

		if (vPks==null || vPks.Length!=pks.Length)
		{
            if (pks.Length != 0)
                throw new SchemaException(ErrorMessages.ViewErrFromView + Entity.Name, Entity.Name, typeof(SchemaObjects.TableView));
			return;
		}
		for (int i=0; i<vPks.Length; i++)
		{
			if (vPks[i]==null)
                throw new SchemaException(ErrorMessages.ViewErrFromView + Entity.Name, Entity.Name, typeof(SchemaObjects.TableView));
		}			
		columnArray = vPks;
	}

	internal override int FindRowIndex(object[] keyValues)
	{
        int no = m_viewExtension.SimpleEntity.FindRowIndex(keyValues);
		return m_viewExtension.FromSimpleIndex(no);
	}

	/// <summary>
	/// Phases run in this order: view Prepare, base Prepare, view Check, base Perform, view
	/// Perform. The base table takes part only for whole-row changes, where there is no field
	/// index, or for a lookup column, whose source column number is used there. The owner in the
	/// base table is the slave item the ViewLink finds at the view row index.
	/// </summary>
	internal override void ReportChanges(Notification p)
	{
		DataItemHandle handle = p as DataItemHandle;
		FieldChangeEvent fieldEvent = p as FieldChangeEvent;
	  	DataItem owner = (handle == null ? null : handle.Item);
		int changed = (fieldEvent == null ? -1 : fieldEvent.Index);
	  	FieldDefinition fobj = (changed == -1 ? null : columns[changed]);

        DataItem superOwner = (owner == null ? null : m_viewExtension.FindSlaveItem(owner.RowIndex));
        int superChanged = -1;
        if (fobj != null && fobj is ChildRelationInfo)
        {
            superChanged = ((ChildRelationInfo)fobj).SourceColumn.No;
        }

		p.Propagate(this, owner, changed, ActionPhase.Prepare, true, false);
		if (superChanged != -1 || changed == -1)
            p.Propagate(m_viewExtension.SimpleEntity, superOwner, superChanged, ActionPhase.Prepare, true, false);			
         p.Propagate(this, owner, changed, ActionPhase.Check, true, false);
         if (superChanged != -1 || changed == -1)
             p.Propagate(m_viewExtension.SimpleEntity, superOwner, superChanged, ActionPhase.Perform, true, false);
         p.Propagate(this, owner, changed, ActionPhase.Perform, true, false);
	}

    internal ViewLink ViewLink
    {
        get { return m_viewExtension; }
    }
}

  public class SimpleTableViewRow : DataItem
 {
  	internal SimpleTableViewRow(Rowset rowset, StorageRow storageRow, C1DataRow userRowObj) : base(rowset, storageRow, userRowObj) {}
 }
}
