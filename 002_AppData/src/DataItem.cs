/*
 * Wraps one storage row of a rowset as an editable item for data binding. Property discovery is
 * answered by the rowset's item list, and edits, value changes and validation run as notification
 * actions. Many operations recurse through the rowset's child links, taking the slave item at the
 * same index, so versions, state, errors and commits cover related rows. An open edit is tracked
 * in three places: the storage row's Proposed version, the rowset's EditingRows list, and the
 * item's changed-column list and modified flag. A new row stays in add-new state until EndEdit,
 * TryCommitNew or a cancel ends it.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.ComponentModel;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;
using C1.Util.Localization;

namespace App.Data
{
	/// <summary>
	/// Represents a data item (item of a table or a view).
	/// </summary>
	public class DataItem : IEditableObject, IC1EditableObject, ICustomTypeDescriptor, IDataErrorInfo
	{
		Rowset m_rowset;
		/// <summary>
		/// Position of the item in its rowset, taken from the storage row's StorageIndex at
		/// construction and changed later only through RowIndex.
		/// </summary>
		int m_no;
		C1DataRow m_udr;
		StorageRow m_sr;
        /// <summary>
        /// True while the item is a new row not yet committed. EditState then reports Detached, and
        /// EndEdit commits through CommitAddNew instead of EndEditAction.
        /// </summary>
        bool m_detached;
        /// <summary>
        /// Set whenever IsAddingNew becomes true. AcceptEdits reads it together with the session's
        /// NotifyAddNewTwice flag to choose ItemAdded over ItemChanged, then clears it.
        /// </summary>
        bool m_beginEdit;
        /// <summary>
        /// While set, TryCommitNew does not commit the new row automatically. EndAddNew clears it.
        /// </summary>
        bool m_addNewDeferred;
		bool m_suspended;
        /// <summary>
        /// Error texts indexed by field number, with null meaning no entry. The whole list is null
        /// whenever every entry is null.
        /// </summary>
        ArrayList m_fieldErrors;
		/// <summary>
		/// Field numbers changed during the open edit, each stored once. TrackChangedColumn fills
		/// it and RemoveFromEditList discards it.
		/// </summary>
		ArrayList m_userChanges;
		/// <summary>
		/// Set by MarkChildrenEditing and counted by IsModified. Cleared together with the changed
		/// columns.
		/// </summary>
		bool m_modified;
		int m_editDepth;
		/// <summary>
		/// Pending new rows in child rowsets that belong to this item. AddPendingAddNew registers
		/// them and EndAddNew drains them.
		/// </summary>
		ProxyRowRefList m_childZombies;
        /// <summary>
        /// Named rowset attachments, created on the first AddAttachment.
        /// </summary>
        ListDictionary m_notifyVars;

		internal DataItem(Rowset rowset, StorageRow storageRow, C1DataRow userRowObj)
		{
			m_rowset  = rowset;
			m_no  = storageRow.StorageIndex;
            m_udr = userRowObj;
            m_sr = storageRow;
		}

 		#region implementing interface ICustomTypeDescriptor

		AttributeCollection ICustomTypeDescriptor.GetAttributes()
		{
			return new AttributeCollection(new Attribute[] {});
		}

		string ICustomTypeDescriptor.GetClassName()
		{
			return null;
		}

		string ICustomTypeDescriptor.GetComponentName()
		{
			return null;
		}

		TypeConverter ICustomTypeDescriptor.GetConverter()
		{
			return null;
		}

		EventDescriptor ICustomTypeDescriptor.GetDefaultEvent()
		{
			return null;
		}

		PropertyDescriptor ICustomTypeDescriptor.GetDefaultProperty()
		{
			return null;
		}

		object ICustomTypeDescriptor.GetEditor(Type c)
		{
			return null;
		}

		EventDescriptorCollection ICustomTypeDescriptor.GetEvents()
		{
			return null;
		}

		EventDescriptorCollection ICustomTypeDescriptor.GetEvents(Attribute[] c)
		{
			return null;
		}

		/// <summary>
		/// Every item of the rowset reports the same property set, taken from the rowset's item
		/// list, and the attribute filter is ignored.
		/// </summary>
		PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties()
		{
			return m_rowset.Items.GetItemProperties(null);
		}

		PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties(Attribute[] c)
		{
			return m_rowset.Items.GetItemProperties(null);
		}

		object ICustomTypeDescriptor.GetPropertyOwner(PropertyDescriptor c)
		{
			return this;
		}

		#endregion implementing interface ICustomTypeDescriptor

		#region implementing interface IEditableObject

		void IEditableObject.BeginEdit()
		{
			BeginEditCore(true);
		}

		/// <summary>
		/// When called for listeners while the rowset already has a pending edit, the item is only
		/// recorded as the rowset's pending item. Otherwise suspended, detached and deleted items,
		/// and rows already holding a Proposed version, return at once, so repeated calls are
		/// harmless. Errors from BeginEditAction are reported through ShowException rather than
		/// rethrown. Only the listener path makes this item the rowset's current item.
		/// </summary>
		internal void BeginEditCore(bool callListeners)
		{
			if (callListeners && m_rowset.HasPendingEdit)
			{
				m_rowset.PendingItem = this;
				return;
			}
			DataRowStateEnum curState = this.EditState;

			if (m_suspended || curState == DataRowStateEnum.Detached)
				return;

			// Handle change while deleted
			if (curState == DataRowStateEnum.Deleted)
				return;

			if (m_sr.HasVersion(DataRowVersion.Proposed))
				return; // already editing
			
			try
			{
				Notification c = new BeginEditAction(this, ActionPhase.All);
				c.Execute();
			}	
			catch (Exception e)
			{
				ShowException(e);
			}

			if (callListeners)
				m_rowset.CurrentItem = this;
		}

        /// <summary>
        /// Puts slave items into edit mode depth first. This item then joins the rowset's
        /// EditingRows at most once and opens a Proposed version on its storage row if none exists
        /// yet.
        /// </summary>
        internal void PrepareAddNew()
        {
            CheckSuspended();
            
            DataItem j;
            foreach (ChildRelation relation in m_rowset.ChildLinks)
            {
                j = relation.FindSlaveItem(m_no);
                if (j == null)
                    continue;
                j.PrepareAddNew();
            }
            if (m_rowset.EditingRows.IndexOf(this) == -1)
                m_rowset.EditingRows.Add(this);
            if (!m_sr.HasVersion(DataRowVersion.Proposed))
                m_sr.BeginEdit();
        }

		/// <summary>
		/// Does nothing without a Proposed version or for a deleted row. A new row is committed
		/// through CommitAddNew and any other row through EndEditAction. Exceptions go to
		/// ShowException and are not rethrown.
		/// </summary>
		void IEditableObject.EndEdit()
		{
			try
			{
				CheckSuspended();

				if (!m_sr.HasVersion(DataRowVersion.Proposed))
					return;
			
				DataRowStateEnum curState = this.EditState;

				if (curState == DataRowStateEnum.Deleted)
					return;
				if (m_detached)
					CommitAddNew();
				else
				{
					Notification c = new EndEditAction(this, ActionPhase.All);
					c.Execute();
				}
			}
			catch (Exception e)
			{
				ShowException(e);
			}
		}

		internal void CommitAddNew()
		{
			Notification c = new ChildNotification(this, ActionPhase.All, false);
			c.Execute();
		}

        /// <summary>
        /// Commits slave items first, then this row. Before the storage row's EndEdit, the bound
        /// views of each user-changed column are refreshed where the proposed value differs from
        /// the current one. EndEdit runs between the session's BeginCurrentRow and EndCurrentRow,
        /// and EndCurrentRow runs even if EndEdit throws. The item always ends up out of the
        /// editing list.
        /// </summary>
        internal void AcceptEdits(Rowset rowset, DataItem recipient, ChildRelation relation)
        {
            CheckSuspended();
            DataItem j;
            foreach (ChildRelation relation2 in m_rowset.ChildLinks)
            {
                j = relation2.FindSlaveItem(m_no);
                if (j != null)
                {
                    j.AcceptEdits(rowset, recipient, relation2);
                }
            }
            // True only for a new row when the session's mode includes NotifyAddNewTwice. Such a
            // row reports ItemAdded instead of ItemChanged, and every bound view of its changed
            // columns is refreshed without comparing values.
            bool notifyTwice = m_beginEdit && ((m_rowset.Session.NotificationMode & ListChangedFlags.NotifyAddNewTwice) != 0);
            if (m_sr.HasVersion(DataRowVersion.Proposed))
            {
                // Read before EndEdit, because committing changes the storage row state that
                // HasChanges inspects.
                bool hasChanges = HasChanges;
                if (m_userChanges != null && m_sr.HasVersion(DataRowVersion.Current))
                {
                    foreach (int no in m_userChanges)
                    {
                        ColumnField field = m_rowset.Columns[no] as ColumnField;
                        if (field != null && field.BoundViews != null)
                        {
                            foreach (BoundView view in field.BoundViews)
                            {
                                if (!m_sr[field.ColumnName, DataRowVersion.Proposed].Equals(m_sr[field.ColumnName, DataRowVersion.Current]))
                                    view.Refresh(true);
                            }
                        }
                    }
                }
                m_rowset.Session.BeginCurrentRow(m_sr);
                try
                {
                    m_sr.EndEdit();
                }
                finally
                {
                    m_rowset.Session.EndCurrentRow();
                }
                if (!notifyTwice && (m_rowset.Session.NotificationMode & ListChangedFlags.NotifyEndEdit) != 0 && IsModified)
                {
                    m_rowset.RaiseListChanged(ListChangedType.ItemChanged, m_no, ChangeSource.Row, rowset, recipient, null, relation);
                }
                // A row that had neither a non-Unchanged state nor tracked columns before the
                // commit is accepted at once, so an empty edit leaves it Unchanged.
                if (!hasChanges)
                {
                    m_sr.AcceptChanges();
                }
            }
            if (notifyTwice)
            {
                m_rowset.RaiseListChanged(ListChangedType.ItemAdded, m_no, ChangeSource.Row, rowset, recipient, null, relation);
                if (m_userChanges != null)
                {
                    foreach (int no in m_userChanges)
                    {
                        ColumnField field = m_rowset.Columns[no] as ColumnField;
                        if (field != null && field.BoundViews != null)
                        {
                            foreach (BoundView view in field.BoundViews)
                                view.Refresh(true);
                        }
                    }
                }
            }
            this.m_beginEdit = false;
            RemoveFromEditList();
        }

        internal void RemoveFromEditList()
        {
            int num = this.m_rowset.EditingRows.IndexOf(this);
            if (num != -1)
            {
                this.m_rowset.EditingRows.RemoveAt(num);
            }
            this.m_userChanges = null;
            this.m_modified = false;
        }

		void IEditableObject.CancelEdit()
		{
			try
			{
				if (this.EditState == DataRowStateEnum.Deleted)
					return;
				Notification c = new CancelEditAction(this, ActionPhase.All);
				c.Execute();
			}
			catch (Exception e)
			{
				ShowException(e);
			}
		}

        /// <summary>
        /// Cancels slave items first, walking the child links from last to first. Field errors are
        /// cleared only for rows that are not new. In a rowset whose storage rowset is another
        /// rowset, only the recipient item goes further. A new row leaves add-new state and is
        /// removed from the rowset. An existing row in EditingRows loses its proposed values,
        /// reports ItemChanged if it was modified, and then reopens an edit through PrepareAddNew.
        /// </summary>
        internal void CancelPendingEdit(Rowset rowset, DataItem recipient, ChildRelation relation)
        {
            ChildRelation j;
            int num;
            DataItem item;
            for (num = this.m_rowset.ChildLinks.Count - 1; num >= 0; num--)
            {
                j = (ChildRelation)this.m_rowset.ChildLinks[num];
                item = j.FindSlaveItem(this.m_no);
                if (item != null)
                {
                    item.CancelPendingEdit(rowset, recipient, j);
                }
            }
            if (!this.m_detached)
            {
                ClearFieldErrors();
            }
            if (this.m_rowset.StorageRowset != this.m_rowset && recipient != this)
                return;
            if (this.m_detached)
            {
                EndAddNew();
                this.m_rowset.RemoveAt(this.m_no);
                return;
            }
            CheckSuspended();
            if (m_rowset.EditingRows.IndexOf(this) == -1)
            {
                return;
            }
            // Captured first, because RemoveFromEditList clears both the modified flag and the
            // changed columns.
            bool modified = IsModified;
            RemoveFromEditList();
            m_sr.CancelEdit();
            if (modified)
            {
                this.m_rowset.RaiseListChanged(ListChangedType.ItemChanged, this.m_no, ChangeSource.Row, rowset, recipient, null, relation);
            }
            PrepareAddNew();
        }

		internal void IncrementEditDepth()
		{
			m_editDepth++;
		}

		/// <summary>
		/// Returns early once the item is marked modified. A read-only rowset raises
		/// DisabledOperationException, which like any other error here is reported through
		/// ShowException instead of reaching the caller. An edit is opened first when no Proposed
		/// version exists.
		/// </summary>
		void IC1EditableObject.RequestModification()
		{
            try
            {
                if (m_modified)
                    return;
                if (m_rowset.ReadOnly)
                    throw new DisabledOperationException(this.m_rowset.DataTable, OperationEnum.Modify);
                if (!m_sr.HasVersion(DataRowVersion.Proposed))
                    ((IEditableObject)this).BeginEdit();
                Notification c = new RequestModificationAction(this, ActionPhase.All);
                c.Execute();
            }
            catch (Exception e)
            {
                ShowException(e);
            }
		}

        /// <summary>
        /// Marks this item modified and recurses into the slave items of non-hidden child links.
        /// The read-only check repeats at each level, so a read-only child rowset stops the descent
        /// there.
        /// </summary>
        internal void MarkChildrenEditing()
        {
            if (m_rowset.ReadOnly)
                return;
            CheckSuspended();
            m_modified = true;
            DataItem j;
            foreach (ChildRelation relation in m_rowset.ChildLinks)
            {
                if (!relation.IsHidden)
                {
                    j = relation.FindSlaveItem(m_no);
                    if (j != null)
                        j.MarkChildrenEditing();
                }
            }
        }

		#endregion implementing interface IEditableObject

		string IDataErrorInfo.Error 
		{
			get 
			{
				return RowError;
			}
		}

		string IDataErrorInfo.this[string columnName] 
		{
			get 
			{
				// Field errors are read from the user row object, not from the local error list.
				return m_udr.GetFieldError(columnName);
			}
		}

		internal object GetFieldValue(int no, bool callListeners, DataRowVersionEnum version, bool onlyAttchedItems)
		{
			CheckSuspended();
			FieldDefinition field = m_rowset.Columns[no];

			return field.InternalGet(this, callListeners, version, onlyAttchedItems, true);
		}

		/// <summary>
		/// Returns the value in the field's declared type. A value already of that type is returned
		/// unchanged, DBNull becomes ExpressionUtil's default for the type, and anything else is
		/// converted with the rowset's culture.
		/// </summary>
		internal object GetFieldValueAs(int no, bool callListeners, DataRowVersionEnum version, bool onlyAttchedItems)
		{
			CheckSuspended();
			FieldDefinition field = m_rowset.Columns[no];

			object v = field.InternalGet(this, callListeners, version, onlyAttchedItems, true);
			if (v.GetType() == field.DataType)
				return v;
			if (v == System.Convert.DBNull)
				return ExpressionUtil.GetDefaultValue(field.DataType);

			ExpressionUtil.CheckType(ref v, field.DataType, m_rowset.Culture);
			return v;
		}

		/// <summary>
		/// Checks run in order. A read-only rowset is rejected first. A string bound for a string
		/// field that ends in a NUL character loses all trailing NULs, so "ab\0\0" becomes "ab".
		/// The value is then converted, and a value equal to the current one returns without any
		/// notification. Only after that is a read-only field rejected, and new rows may still set
		/// read-only fields.
		/// </summary>
		internal void SetFieldValue(int no, object val)
		{
			CheckSuspended();

			if (m_rowset.ReadOnly)
				throw new DisabledOperationException(m_rowset.DataTable, OperationEnum.Modify);

			FieldDefinition field = m_rowset.Columns[no];

            if (field.DataType == typeof(string) && val.GetType() == typeof(string))
            {
                string complexString = (string)val;
                if (complexString.Length != 0)
                {
                    char lastChar = complexString[complexString.Length - 1];
                    if (lastChar == 0)
                    {
                        val = complexString.TrimEnd(new char[] { '\x0000' });
                    }
                }
            }

			ExpressionUtil.CheckType(ref val, field.DataType, m_rowset.Culture);
			if (GetCurrentValue(no).Equals(val))
				return;

			if (!m_detached && field.ReadOnly)
				throw new DisabledOperationException(m_rowset.DataTable, OperationEnum.Modify);

			Notification c = new SetValueAction(this, no, val, ActionPhase.All);
			c.Execute();
		}

		/// <summary>The value as it stands, in the open edit where there is one.</summary>
		internal object GetCurrentValue(int no)
		{
			return GetFieldValue(no, false, DataRowVersionEnum.Default, true);
		}

		/// <summary>
		/// Override this method to react immediately before the value of a field is changed.
		/// </summary>
		protected internal virtual void OnPreFieldChanged(int fieldNo, ref object val)
		{
			CheckSuspended();
			// Clears the field's error before the user row sees the new value, which it may
			// replace through the ref parameter.
			SetFieldErrorText(fieldNo, "");
			m_udr.OnPreFieldChanged(fieldNo, ref val);
		}

		/// <summary>
		/// Override this method to react immediately after the value of a field is changed.
		/// </summary>
		protected internal virtual void OnPostFieldChanged(int fieldNo, object val, object oldVal)
		{
			CheckSuspended();
			m_udr.OnPostFieldChanged(fieldNo, val, oldVal);
		}

		/// <summary>
		/// Override this method to react immediately after rollback of all pending changes of
		/// this item (that occurs because of a RejectChanges call in some of ancestor items).
		/// </summary>
		protected internal virtual void OnAfterChanges()
		{
			CheckSuspended();
			m_udr.OnAfterChanges();
		}

		/// <summary>
		/// Override this method to react before the row is put in edit mode. This event is raised 
		/// also when the row is already in edit mode (explicitly or implicitly).
		/// </summary>
		protected internal virtual void OnPreBeginEdit()
		{
			CheckSuspended();
			m_udr.OnPreBeginEdit();
		}

		/// <summary>
		/// Override this method to react after the row is put in edit mode. 
		/// </summary>
		protected internal virtual void OnPostBeginEdit()
		{
			CheckSuspended();
			m_udr.OnPostBeginEdit();
		}

        protected internal virtual void OnPreEndEdit(bool modified)
        {
            CheckSuspended();
            m_udr.OnPreEndEdit(modified);
        }

        /// <summary>
        /// Override this method in order to react after finishing editing.
        /// This event gets raised even if the row is in inserting state.
        /// </summary>
        /// <param name="modified">True, if data has been changed during editing; otherwise false.</param>
        protected internal virtual void OnPostEndEdit(bool modified)
        {
            CheckSuspended();
            m_udr.OnPostEndEdit(modified);
        }

		/// <summary>
		/// Override this method to react immediately before SimpleRowset.CancelEdit gets called.
		/// </summary>
		protected internal virtual void OnPreCancelEdit()
		{
			CheckSuspended();
			m_udr.OnPreCancelEdit();
		}

		/// <summary>
		/// Override this method to react immediately after SimpleRowset.CancelEdit has been completed.
		/// </summary>
		protected internal virtual void OnPostCancelEdit()
		{
			CheckSuspended();
			m_udr.OnPostCancelEdit();
		}

		/// <summary>
		/// Override this method to react immediately before SimpleRowset.EndAddNew gets called.
		/// </summary>
		protected internal virtual void OnPreEndAddNew()
		{
			CheckSuspended();
			m_udr.OnPreEndAddNew();
		}

		/// <summary>
		/// Override this method to react immediately after SimpleRowset.EndAddNew has been completed.
		/// </summary>
		protected internal virtual void OnPostEndAddNew()
		{
			CheckSuspended();
			m_udr.OnPostEndAddNew();
		}

		/// <summary>
		/// Override this method to react immediately before the first change of an existing row.
		/// </summary>
		protected internal virtual void OnPreFirstChange()
		{
			CheckSuspended();
			m_udr.OnPreFirstChange();
		}

		/// <summary>
		/// Override this method to react immediately after the first change of an existing row.
		/// </summary>
		protected internal virtual void OnPostFirstChange()
		{
			CheckSuspended();
			m_udr.OnPostFirstChange();
		}

		/// <summary>
		/// Override this method to react immediately after a new data item/record has been added.
		/// </summary>
		/// <param name="parentRow">The parent row in the parent table. Null, if not associated with a parent table.</param>
		protected internal virtual void OnPostAddNew(DataItem parentRow)
		{
			CheckSuspended();
			m_udr.OnPostAddNew(parentRow);
		}

		/// <summary>
		/// Override this method to react immediately before a data item/record gets deleted.
		/// </summary>
		protected internal virtual void OnPreDelete()
		{
			CheckSuspended();
			m_udr.OnPreDelete();
		}

		/// <summary>
		/// Override this method to react immediately after deleting a data item/record.
		/// </summary>
		protected internal virtual void OnPostDelete(object[] values)
		{
			m_udr.OnPostDelete(values);
		}

		/// <summary>
		/// Override this method to react immediately after detecting child items/records.
		/// </summary>
		protected internal virtual void OnGetChildRows(ref ArrayList list, string relationName)
		{
			m_udr.OnGetChildRows(ref list, relationName);
		}

		/// <summary>
		/// Override this method to react immediately after detecting the parent item/record.
		/// </summary>
		protected internal virtual C1DataRow OnGetParentRow(string relationName)
		{
			return m_udr.OnGetParentRow(relationName);
		}

		internal void Recalculate()
		{
			CheckSuspended();
			Notification c = new ValidateAction(this, ActionPhase.All);
			c.Execute();
		}

		/// <summary>
		/// Without child links the storage row answers. With child links the answer comes only from
		/// slave items: every link needs a slave item at this index that itself has the version,
		/// and a missing slave item gives false.
		/// </summary>
		internal bool HasVersion(DataRowVersionEnum version)
		{
			CheckSuspended();
			if (m_rowset.ChildLinks.Count == 0)
				return m_sr.HasVersion(StateMapper.ToDataRowVersion(version));

			DataItem j;
			foreach (ChildRelation relation in m_rowset.ChildLinks)
			{
				j = relation.FindSlaveItem(m_no);
				if (j == null)
					return false;
				if (!j.HasVersion(version))
					return false;
			}
			return true;
		}

		/// <summary>
		/// Accepts the storage row, then the slave items recursively, all under the session lock,
		/// which is released even when a step throws.
		/// </summary>
		internal void AcceptChanges()
		{
			m_rowset.Session.Lock();
			try
			{
				CheckSuspended();
			
				m_sr.AcceptChanges();
				DataItem j;
				foreach (ChildRelation relation in m_rowset.ChildLinks)
				{
					j = relation.FindSlaveItem(m_no);
					if (j != null)
						j.AcceptChanges();
				}
			}
			finally
			{
				m_rowset.Session.Unlock();
			}
		}

		/// <summary>
		/// A new row, whose storage state is Added or Detached, is removed from the rowset instead
		/// of rolled back. Any other row is rolled back recursively with this item as recipient.
		/// </summary>
		internal void RejectChanges()
		{
			m_rowset.Session.Lock();
			try
			{
				CheckSuspended();
                if (m_sr.RowState == System.Data.DataRowState.Detached || m_sr.RowState == System.Data.DataRowState.Added)
                    m_rowset.RemoveChild(m_rowset, m_no, true, true);
                else
                    RejectChangesRecursive(m_rowset, this, (ChildRelation)null);
			}
			finally
			{
				m_rowset.Session.Unlock();
			}
		}

		/// <summary>
		/// Rolls back the storage row, then the slave items, and only then raises ItemChanged for
		/// this index, so children report before their parent.
		/// </summary>
		internal void RejectChangesRecursive(Rowset rowset, DataItem recipient, ChildRelation relation)
		{
			m_sr.RejectChanges();
			DataItem j;
			foreach (ChildRelation relation2 in m_rowset.ChildLinks)
			{
				j = relation2.FindSlaveItem(m_no);
				if (j != null)
					j.RejectChangesRecursive(rowset, recipient, relation2);
			}
			m_rowset.RaiseListChanged(ListChangedType.ItemChanged, m_no, ChangeSource.Row, rowset, recipient, null, relation);
		}

		internal void NotifyAddNew()
		{
			Notification c = new AddNewAction(this, ActionPhase.All);
			c.Execute();
		}

		/// <summary>
		/// AllowDelete is checked before anything else. The item array is captured before removal,
		/// so OnPostDelete receives the values the row had. Afterwards every source of the data
		/// table refreshes its row count.
		/// </summary>
		internal void Delete()
		{
		  	if (!m_rowset.AllowDelete)
				throw new DisabledOperationException(m_rowset.DataTable, OperationEnum.Delete);

			CheckSuspended();
			object[] values = m_udr.ItemArray;
			OnPreDelete();
			m_rowset.RemoveChild(m_rowset, m_no, false, false);
			OnPostDelete(values);
            foreach (BaseDataTableSource dataSource in this.m_rowset.DataTable.Sources)
                dataSource.UpdateRowCount();
		}

		/// <summary>
		/// Null counts as empty, and no list is created just to hold an empty text. The list is
		/// padded with nulls up to fieldNo, so field 3 on an empty list gives four entries. Nothing
		/// changes when the text equals the user row's current error for the field. After storing,
		/// a list of only nulls is dropped, then the rowset's error state is updated and
		/// ItemChanged is raised.
		/// </summary>
		internal void SetFieldErrorText(int fieldNo, string error)
		{
			if (error==null)
				error="";

			if (m_fieldErrors==null)
			{
				if (error.Length==0)
					return;
				m_fieldErrors = new ArrayList();
			}

			while (fieldNo >= m_fieldErrors.Count)
				m_fieldErrors.Add(null);

			if (error == m_udr.GetFieldError(fieldNo))
				return;

			m_fieldErrors[fieldNo]=error;

			bool hasError=false;
			for (int i=0; !hasError && i<m_fieldErrors.Count; i++)
				if (m_fieldErrors[i]!=null)
					hasError=true;

			if (!hasError)
				m_fieldErrors=null; 

			m_rowset.UpdateErrorState(this, false);
            m_rowset.RaiseListChanged(ListChangedType.ItemChanged, m_no, ChangeSource.Row, m_rowset, this, null, null);
		}

		internal void ClearFieldErrors()
		{
			m_fieldErrors=null; 
			m_rowset.UpdateErrorState(this, true);
            m_rowset.RaiseListChanged(ListChangedType.ItemChanged, m_no, ChangeSource.Row, m_rowset, this, null, null);
		}

		/// <summary>
		/// Unless errors are kept, the rowset's error state is updated with the same true flag that
		/// ClearFieldErrors passes.
		/// </summary>
		internal void SetSuspended(bool keepErrors)
		{
			m_suspended = true;
			if (!keepErrors)
				m_rowset.UpdateErrorState(this, true);
		}

		/// <summary>
		/// For a new row, each pending child add is reset in its proxy rowset and unregistered. The
		/// loop always takes the first entry, so it ends only as RemovePendingAddNew shrinks the
		/// list. Both add-new flags are cleared in every case.
		/// </summary>
		internal void EndAddNew()
		{
			if (m_detached && m_childZombies!=null)
			{
				while (m_childZombies.Count!=0)
				{				
					ProxyRowRef a = (ProxyRowRef) m_childZombies[0];
					a.ProxyRowset.ResetAddNew(this, a.RowNumber);				
					RemovePendingAddNew(a.ProxyRowset);
				}
			}
			m_detached=false;
			m_addNewDeferred=false;
		}

		internal void CheckSuspended()
		{
		}

		/// <summary>
		/// Records a field number only while a Proposed version exists, and stores each number
		/// once.
		/// </summary>
		internal void TrackChangedColumn(int no)
		{
			if (m_sr.HasVersion(DataRowVersion.Proposed))
			{
				if (m_userChanges==null)
					m_userChanges = new ArrayList();

				if (m_userChanges.IndexOf(no)==-1)
					m_userChanges.Add(no);
			}
		}

		internal void AddPendingAddNew(BoundView d, int no)
		{
			if (m_childZombies==null)
				m_childZombies = new ProxyRowRefList();
			m_childZombies.AddFor(d, this, no);
		}

		internal void RemovePendingAddNew(BoundView d)
		{
			m_childZombies.RemoveFor(d);
		}

		internal RowsetAttachment FindAttachment(string variableName)
		{
			if (m_notifyVars==null)
				return null;

			return m_notifyVars[variableName] as RowsetAttachment;
		}

		/// <summary>
		/// ListDictionary.Add throws on a duplicate name, so each variable name can be attached
		/// only once.
		/// </summary>
		internal void AddAttachment(string variableName, RowsetAttachment val)
		{
			if (m_notifyVars==null)
				m_notifyVars = new ListDictionary();

			m_notifyVars.Add(variableName, val);
		}

		/// <summary>
		/// Clears the events of every attachment but keeps the attachments registered.
		/// </summary>
		internal void ResetAttachments()
		{
			if (m_notifyVars==null)
				return;

			foreach(RowsetAttachment n in m_notifyVars.Values)
				n.ClearEvents();
		}

		/// <summary>
		/// Returns the first related item found, trying child links in their list order.
		/// </summary>
		internal DataItem FindRelatedItem(ChildRelation foreignRel)
		{
			DataItem j;
			foreach (ChildRelation relation in m_rowset.ChildLinks)
			{
				j = relation.FindForeignItem(this, foreignRel);
				if (j!= null)
					return j;
			}
			return null;
		}

		internal bool CanCascadeField(ChildRelation foreignRel, int field)
		{
			foreach (ChildRelation relation in m_rowset.ChildLinks)
			{
                if (relation.IsRelatedChange(this, foreignRel, field))
                    return true;
			}
			return false;
		}

		/// <summary>
		/// Commits a new row automatically when the rowset has AutoEndAddNew, the row is neither
		/// suspended nor deferred, and the row is complete. Complete means the rowset returns a
		/// non-empty value array with no entry that ExpressionUtil.IsEmpty rejects, every field
		/// that disallows DBNull has a value, and no pending child add belongs to a parent that is
		/// itself still being added. The commit uses the same ChildNotification as CommitAddNew,
		/// flagged true and executed deferred.
		/// </summary>
		internal void TryCommitNew()
		{
			if (!m_suspended && m_detached && !m_addNewDeferred && m_rowset.AutoEndAddNew)
			{
				object[] values = m_rowset.GetValues(m_no);
				bool complete = values != null && values.Length != 0;
				for (int i = 0; complete && i < values.Length; i++)
				{
					if (ExpressionUtil.IsEmpty(values[i]))
						complete = false;
				}
				for (int i = 0; complete && i < m_rowset.Columns.Count; i++)
				{
					FieldDefinition field = m_rowset.Columns[i];
					if (!field.AllowDBNull && ExpressionUtil.IsEmpty(this[i]))
						complete = false;
				}
				if (m_childZombies != null)
				{
					DataItem parent;
					foreach (ProxyRowRef a in m_childZombies)
					{
						parent = a.ProxyRowset.ParentRow;
						if (parent != null && parent.IsAddingNew)
							complete = false;
					}
				}
				if (complete)
				{
					Notification c = new ChildNotification(this, ActionPhase.All, true);
					c.ExecuteWith(false, ActionFlags.Deferred);
				}
			}
		}

		/// <summary>
		/// True when any child link reports a reference to this item. Every link is checked even
		/// after a match.
		/// </summary>
		internal bool IsReferencedByChild()
		{
			bool referenced = false;
			foreach (ChildRelation relation in m_rowset.ChildLinks)
			{
				if (relation.HasReferenceTo(this))
					referenced = true;
			}
			return referenced;
		}

        /// <summary>
        /// Errors become an ErrorsOccured event on the data set. With no data set they are dropped.
        /// </summary>
        private void ShowException(Exception e)
        {
            C1DataSet ds = m_rowset.DataTable.DataSet;
            if (ds != null)
                ds.NotifyEvent(DataSetEventStatusEnum.ErrorsOccured, e);
        }

		/// <summary>
		/// Gets the C1DataRow object represented by this data item.
		/// </summary>
		[
		R("DataItem.DataRow", "Gets the C1DataRow object represented by this data item.")
		]
		public C1DataRow DataRow
		{
			get{return m_udr;}
		}

		/// <summary>
		/// Reads return the value of the open edit where there is one. Writes go through every
		/// check in SetFieldValue.
		/// </summary>
		[System.Runtime.CompilerServices.IndexerName("ItemByPosition")]
		internal object this[int no]
		{
			get
			{
				return GetCurrentValue(no);
			}
			set
			{
				SetFieldValue(no, value);
			}
		}

		internal object GetValueByName(string strName)
		{
			FieldDefinition f = m_rowset.Columns.GetColumn(strName);
			return GetCurrentValue(f.No);
		}

		internal void SetValueByName(string strName, object value)
		{
			FieldDefinition f = m_rowset.Columns.GetColumn(strName);
			SetFieldValue(f.No, value);
		}

		/// <summary>
		/// Unlike GetCurrentValue, version reads call listeners.
		/// </summary>
		internal object GetValueByVersion(int no, DataRowVersionEnum version)
		{
			return GetFieldValue(no, true, version, true);
		}

		internal object GetValueByNameAndVersion(string strName, DataRowVersionEnum version)
		{
			FieldDefinition f = m_rowset.Columns.GetColumn(strName);
			return GetFieldValue(f.No, true, version, true);
		}

		/// <summary>
		/// The item's own add-new flag takes precedence. Storage states Added, Deleted and Detached
		/// are returned directly. For any other state, a rowset without child links maps the
		/// storage state, while with child links the result comes from slave items only: Modified
		/// if any slave item is Modified or Added, otherwise Unchanged.
		/// </summary>
		internal DataRowStateEnum EditState 
		{
			get 
			{
				if (m_detached)
					return DataRowStateEnum.Detached;
			
				DataRowState state = m_sr.RowState;
				switch (state)
				{
					case DataRowState.Added:
						return DataRowStateEnum.Added;
					case DataRowState.Deleted:
						return DataRowStateEnum.Deleted;
					case DataRowState.Detached:
						return DataRowStateEnum.Detached;
				}

				if (m_rowset.ChildLinks.Count==0)
					return StateMapper.ToRowState(state);

				DataItem j;
				DataRowStateEnum detailState;
				foreach (ChildRelation relation in m_rowset.ChildLinks)
				{
					j = relation.FindSlaveItem(m_no);
					if (j != null)
					{
						detailState = j.EditState;
						if (detailState == DataRowStateEnum.Modified || detailState == DataRowStateEnum.Added)
							return DataRowStateEnum.Modified;
					}
				}
				return DataRowStateEnum.Unchanged;
			}
		}

		internal Rowset Rowset
		{
			get{return m_rowset;}
		}

		internal int RowIndex 
		{
			get { return m_no; }
			set { m_no=value; }
		}

		internal bool IsSuspended
		{
			get 
			{
				return m_suspended;
			}
		}

		internal StorageRow StorageRow 
		{
			get { return m_sr; }
		}

		internal C1DataRow UserRow 
		{
			get { return m_udr; }
		}

		/// <summary>
		/// Setting true also sets m_beginEdit. Setting false leaves that flag as it is.
		/// </summary>
		internal bool IsAddingNew
        {
            get { return m_detached; }
            set
            {
                m_detached = value;
                if (m_detached)
                    m_beginEdit = true;
            }
        }

		internal bool IsAddNewDeferred
		{
			get { return m_addNewDeferred; }
			set { m_addNewDeferred = value; }
		}

		/// <summary>
		/// Returns the storage row's error, else the first non-empty error of a slave item, else an
		/// empty string. The setter stores null as an empty string and always updates the rowset's
		/// error state, but raises ItemChanged only when the text actually changed.
		/// </summary>
		internal string RowError 
		{
			get
			{
				string s = m_sr.RowError;
				if (!ExpressionUtil.IsEmpty(s))
					return s;
				
				DataItem j;
				foreach (ChildRelation relation in m_rowset.ChildLinks)
				{
					j = relation.FindSlaveItem(m_no);
					if (j!=null)
					{
						s = j.RowError;
						if (!ExpressionUtil.IsEmpty(s))
							return s;
                    }
				}
				return "";
			}
			set
			{
				if (value==null) 
					value = "";
				bool changed = value!=m_sr.RowError;
				m_sr.RowError = value;
				m_rowset.UpdateErrorState(this, false);
                if (changed)
                    m_rowset.RaiseListChanged(ListChangedType.ItemChanged, m_no, ChangeSource.Row, m_rowset, this, null, null);
			}
		}

		internal ArrayList FieldErrors 
		{
			get { return m_fieldErrors; }
		}

		internal ArrayList ChangedColumns 
		{
			get { return m_userChanges; }
		}

		/// <summary>
		/// Counts the modified flag or any tracked column, whereas HasChanges counts a
		/// non-Unchanged storage state or any tracked column.
		/// </summary>
		internal bool IsModified 
		{
			get { return m_modified || ( m_userChanges!=null && m_userChanges.Count!=0 ); }
		}

		internal bool HasChanges
		{
			get 
			{
				return m_sr.RowState != DataRowState.Unchanged || (m_userChanges!=null && m_userChanges.Count!=0);
			}
		}

		internal ProxyRowRefList PendingAddNews
		{
			get {return m_childZombies;}
		}

		internal int EditDepth
		{
			get {return m_editDepth;}
		}
	}
}
