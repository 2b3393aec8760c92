/*
 * Wraps one schema table or view as a bindable list of data items kept over a storage DataTable
 * held in a System.Data.DataSet. Bind registers the rowset with its session and builds column
 * caches, constraint checkers and, for a rowset that is its own storage rowset, the storage table;
 * CompleteChanges then checks keys and constraints. Rows enter through InsertRow or AddNewItem and
 * are committed by CommitRow; RemoveRow and RestoreRow delete and bring them back while shifting
 * row indexes and the integer references held by other rowsets. List-changed events are queued on
 * the current thread's sink when one exists and raised on the item list otherwise.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// Base for rowsets; derived classes decide which rowset owns the storage table (StorageRowset)
	/// and how storage rows become items (WrapRow, RemoveStorageAt, PrepareRows).
	/// </summary>
	internal abstract class Rowset : System.ComponentModel.IListSource, App.Data.InternalImpl.IInternalRowset 
	{
		#region Constants

		/// <summary>
		/// Stem for generated reference column names; AddAutoRefColumn appends the count of
		/// reference columns registered so far.
		/// </summary>
		internal const string RefColumnPrefix = "_C1Data_RefColumn";
		internal static System.Type IntType = typeof(int);
		internal static System.Type LongType = typeof(long);

		#endregion Constants

		#region Variables

		/// <summary>
		/// Schema table or view this rowset presents; the Effective* permissions and the constraint
		/// lists are read from it.
		/// </summary>
		protected App.Data.SchemaObjects.BaseTable baseTable;

		/// <summary>
		/// May be empty; CreateStorage then takes the storage table's generated name.
		/// </summary>
		protected string tableName = "";

		/// <summary>
		/// Created in the constructor and passed this rowset; its Locale, when set, wins in
		/// Culture.
		/// </summary>
		protected C1DataTable dataTable;

		/// <summary>
		/// Null until Bind; Culture, CaseSensitive, SyncVersion and event queueing all read it, so
		/// they need Bind to have run.
		/// </summary>
		protected App.Data.InternalImpl.RowsetSession session;

		protected App.Data.ColumnCollection columns;

		/// <summary>
		/// Either built by CreateStorage or handed in by SetStorage or RebindStorage.
		/// </summary>
		protected App.Data.StorageDataTable storage;

		/// <summary>
		/// Items are kept in row-index order; RemoveRow and RestoreRow renumber the items after the
		/// changed position.
		/// </summary>
		protected ItemList items;

		/// <summary>
		/// Session version taken at the last SyncVersion; ResetState sets it back to 0.
		/// </summary>
		protected long changeStamp;

		/// <summary>
		/// Relations to child rowsets; CommitRow commits through them and CollectRequired recurses
		/// through them.
		/// </summary>
		protected System.Collections.ArrayList childLinks = new System.Collections.ArrayList();

		/// <summary>
		/// Links whose integer reference columns point at this rowset's rows; AddEditLink keeps
		/// each link once.
		/// </summary>
		protected System.Collections.ArrayList editLinks = new System.Collections.ArrayList();

		protected System.Collections.ArrayList linkedRowsets = new System.Collections.ArrayList();

		protected App.Data.RelationCollection parentRelations = new RelationCollection();

		protected App.Data.RelationCollection childRelations = new RelationCollection();

		/// <summary>
		/// Parallel to refNames: entry i of both lists describes reference column i of the storage
		/// table.
		/// </summary>
		protected System.Collections.ArrayList refTypes = new System.Collections.ArrayList();

		protected System.Collections.ArrayList refNames = new System.Collections.ArrayList();

		/// <summary>
		/// Key columns; GetValues reads them and CompleteChanges throws when they are missing from
		/// a diagram-bound, or a verified writable, rowset.
		/// </summary>
		protected FieldDefinition[] columnArray;

		/// <summary>
		/// Built by Bind only when the data set has constraints enabled and the table lists
		/// record-level constraints.
		/// </summary>
		protected ConstraintChecker recordConstraints;

		protected ConstraintChecker fieldConstraints;

		/// <summary>
		/// Items currently in edit; AcceptEdits and RejectEdits iterate over a copy.
		/// </summary>
		protected System.Collections.ArrayList editingRows = new System.Collections.ArrayList();

		/// <summary>The row the rowset's rows are cloned from: its table's, or one the data set's logic gave it.</summary>
		internal C1DataRow rowPrototype;

		/// <summary>
		/// Null until the first item with a row or field error is recorded by UpdateErrorState.
		/// </summary>
		protected System.Collections.ArrayList errorItems;

		/// <summary>
		/// Created on the first AddView.
		/// </summary>
		protected System.Collections.ArrayList dependentViews;

		protected bool isBusy;

		/// <summary>
		/// Set by Bind only for a TableView with a nonzero SegmentRowLimit.
		/// </summary>
		protected DataCache diagramBinding;

		protected App.Data.DataItem currentItem;

		protected App.Data.DataItem pendingItem;

		/// <summary>
		/// Set by ShouldRaise on the first Reset event and cleared by EndPendingEdit; while set,
		/// further Reset events are not raised.
		/// </summary>
		protected bool hasPendingEdit;

		protected bool rowAdded;

		#endregion Variables

		#region Constructors

		/// <summary>
		/// Shares one row prototype per schema table: the first rowset for a table creates it and
		/// later rowsets reuse it. The collections created here receive this rowset, so they are
		/// built after the name and entity fields are set.
		/// </summary>
		internal Rowset(string name, App.Data.SchemaObjects.BaseTable entity)
		{
			baseTable = entity;
			tableName = name;

			if (baseTable.RowPrototype == null)
				baseTable.RowPrototype = new C1DataRow();
			rowPrototype = baseTable.RowPrototype;
			columns = new ColumnCollection(this);
			items = new ItemList(this);
			dataTable = new C1DataTable(this);
		}

		#endregion Constructors

		#region Properties

		#region IInternalRowset
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public abstract App.Data.Rowset StorageRowset{get;}

		/// <summary>
		/// Explicit interface form of the internal Storage property.
		/// </summary>
		System.Data.DataTable App.Data.InternalImpl.IInternalRowset.Storage
		{
			get
			{
				return Storage;
			}
		}

		/// <summary>
		/// Explicit interface form of the abstract StorageRowset property.
		/// </summary>
		App.Data.InternalImpl.IInternalRowset App.Data.InternalImpl.IInternalRowset.StorageRowset
		{
			get
			{
				return this.StorageRowset;
			}
		}
		#endregion

		internal string TableName
		{
			get
			{
				return tableName;
			}
		}

		internal App.Data.SchemaObjects.BaseTable Entity
		{
			get
			{
				return baseTable;
			}
		}

		internal App.Data.InternalImpl.RowsetSession Session
		{
			get
			{
				return session;
			}
		}

		internal App.Data.StorageDataTable Storage
		{
			get
			{
				return storage;
			}
		}

		internal App.Data.FieldDefinition[] ColumnArray
		{
			get
			{
				return columnArray;
			}
		}

		internal ItemList Items
		{
			get
			{
				return items;
			}
		}			
		internal App.Data.ColumnCollection Columns
		{
			get
			{
				return columns;
			}
		}

		internal DataCache DiagramBinding
		{
			get
			{
				return diagramBinding;
			}
		}

		internal long ChangeStamp 
		{
			get 
			{
				return changeStamp;
			}
			set 
			{
				changeStamp = value;
			}
		}

		internal System.Collections.ArrayList EditingRows
		{
			get
			{
				return editingRows;
			}
		}

		internal System.Collections.ArrayList ErrorItems
		{
			get
			{
				return errorItems;
			}
		}

		internal System.Collections.ArrayList ChildLinks
		{
			get
			{
				return childLinks;
			}
		}

		internal System.Collections.ArrayList EditLinks
		{
			get
			{
				return editLinks;
			}
		}

		internal System.Collections.ArrayList LinkedRowsets
		{
			get
			{
				return linkedRowsets;
			}
		}

		internal App.Data.RelationCollection ChildRelations
		{
			get
			{
				return childRelations;
			}
		}

		internal System.Collections.ArrayList DependentViews
		{
			get
			{
				return dependentViews;
			}
		}

		internal bool IsBusy
		{
			get
			{
				return isBusy;
			}
			set
			{
				isBusy = value;
			}
		}

		internal C1DataTable DataTable
		{
			get
			{
				return dataTable;
			}
		}

		internal ConstraintChecker FieldConstraints
		{
			get 
			{
				return fieldConstraints;
			}
		}

		internal ConstraintChecker RecordConstraints
		{
			get 
			{
				return recordConstraints;
			}
		}

		/// <summary>
		/// Delegates to the schema table; AllowAddNew and AllowDelete are virtual so derived
		/// rowsets can narrow them.
		/// </summary>
		internal bool AutoEndAddNew
		{
			get 
			{
				return baseTable.EffectiveAutoEndAddNew;
			}
		}

		internal bool ReadOnly
		{
			get 
			{
				return baseTable.EffectiveReadOnly;
			}
		}

		internal virtual bool AllowAddNew
		{
			get 
			{
				return baseTable.EffectiveAllowAddNew;
			}
		}

		internal virtual bool AllowDelete
		{
			get 
			{
				return baseTable.EffectiveAllowDelete;
			}
		}

		internal bool HasPendingEdit
		{
			get 
			{
				return hasPendingEdit;
			}
		}

		internal bool RowAdded
		{
			get 
			{
				return rowAdded;
			}
			set 
			{
				rowAdded = value;
			}
		}

		internal App.Data.DataItem CurrentItem
		{
			get 
			{
				return currentItem;
			}
			set 
			{
				currentItem = value;
			}
		}

		internal App.Data.DataItem PendingItem
		{
			get 
			{
				return pendingItem;
			}
			set 
			{
				pendingItem = value;
			}
		}

		/// <summary>
		/// Resolution order: the table's own locale, then the data set's locale, and null when
		/// neither exists.
		/// </summary>
		internal System.Globalization.CultureInfo Culture 
		{
			get 
			{
				if (dataTable.Locale != null)
					return dataTable.Locale;

				if (session.DataSet == null)
					return null;

				return session.DataSet.Locale;
			}
		}

		/// <summary>
		/// Without a data set, comparisons are case-sensitive.
		/// </summary>
		internal bool CaseSensitive 
		{
			get 
			{
				if (session.DataSet == null)
					return true;

				return session.DataSet.CaseSensitive;
			}
		}

		#endregion Properties

		#region Methods

		/// <summary>
		/// Order matters: the session and case sensitivity are set first, the column caches are
		/// built before CreateStorage reads each column's storage column, and CreateStorage turns
		/// only the reference columns registered so far into storage columns. Constraint checkers
		/// are made only when the data set has ConstraintsEnabled and the table lists constraints
		/// of that level; each is filled and then Prepared. Only the storage rowset creates a
		/// storage table.
		/// </summary>
		internal virtual void Bind(App.Data.InternalImpl.RowsetSession rowsetSession, System.Data.DataSet dataSet)
		{
			session = rowsetSession;
			if (session != null)
				session.AddRowset(this);

			if (session.DataSet != null)
				dataTable.CaseSensitive = session.DataSet.CaseSensitive;

			columns.InitializeColumns();

			if (session.DataSet != null && session.DataSet.ConstraintsEnabled)
			{
				if (baseTable.ConstraintsRecordLevel != null)
				{
					recordConstraints = new ConstraintChecker(this, null, false);
					foreach (ConstraintInfo constraint in baseTable.ConstraintsRecordLevel)
					{
						recordConstraints.AddConstraint(constraint);
					}

					recordConstraints.Prepare();
				}

				if (baseTable.ConstraintsFieldLevel != null)
				{
					fieldConstraints = new ConstraintChecker(this, null, true);
					foreach (ConstraintInfo constraint in baseTable.ConstraintsFieldLevel)
					{
						fieldConstraints.AddConstraint(constraint);
					}

					fieldConstraints.Prepare();
				}
			}

			if (this.StorageRowset == this)
				CreateStorage(dataSet);

			if (session.DataSet != null)
			{
				App.Data.SchemaObjects.TableView tv = baseTable as App.Data.SchemaObjects.TableView;
				if (tv != null && tv.SegmentRowLimit != 0)
					diagramBinding = new DataCache(rowsetSession.DataSet.DiagramSession, this);
			}
		}

		/// <summary>
		/// Puts the rowset back to its unbound counters: each child link is reset, the change stamp
		/// returns to 0, the row-added flag is cleared and the item list is reset.
		/// </summary>
		internal void ResetState() // Reset
		{
			foreach (App.Data.ChildRelation binding in childLinks)
			{
				binding.Reset();
			}

			changeStamp = 0;
			rowAdded = false;
			items.Reset();
		}

		/// <summary>
		/// PrepareRows runs first in every case. A diagram-bound view needs key columns even
		/// without verify; with verify, a missing key is allowed only on read-only tables, and both
		/// constraint checkers are validated when present.
		/// </summary>
		internal virtual void CompleteChanges(bool verify)
		{
			PrepareRows();
			if (diagramBinding != null)
			{
				if (columnArray == null || columnArray.Length == 0)
					throw new SchemaException(ErrorMessages.NoKeyForView, baseTable.Name, baseTable.GetType());
			}

			if (verify)
			{
				columns.FinishColumns();

				if (columnArray == null || columnArray.Length == 0)
				{
					if (!this.ReadOnly)
						throw new SchemaException(ErrorMessages.NoKeyForTable, baseTable.Name, baseTable.GetType());
				}

				if (recordConstraints != null)
					recordConstraints.Validate();

				if (fieldConstraints != null)
					fieldConstraints.Validate();
			}
		}

		/// <summary>
		/// Hook run by AddNewItem after defaults and the version bump; it does nothing here.
		/// </summary>
		internal virtual void OnItemAdded(int index)
		{
		}

		/// <summary>
		/// Null and DBNull defaults are skipped, so those fields keep whatever the new row already
		/// holds.
		/// </summary>
		internal virtual void ApplyDefaults(int index)
		{
			// Perform for the new row default values
			DataItem item = (DataItem)items[index];

			foreach (FieldDefinition field in columns)
			{
				object value = field.SchemaField.DefaultValue;
				if (value != null && value != System.Convert.DBNull)
					field.SetValue(item, value);
			}
		}

		/// <summary>
		/// Commits a new row in this order: fields that disallow null are checked and the first one
		/// found empty throws; then any pending add-new whose parent row is still being added
		/// throws; then child rows are committed recursively through each child link. A row still
		/// detached is only now added to the storage table, and the item then leaves add-new mode.
		/// </summary>
		internal virtual void CommitRow(int index)
		{
			DataItem item = (DataItem)items[index];

			// Check for the null validation
			for (int i = 0; i < columns.Count; i++)
			{
				FieldDefinition field = columns[i];
				if (!field.AllowNull && ExpressionUtil.IsNull(item[i]))
				{
					string message = string.Format(CultureInfo.CurrentUICulture, ErrorMessages.FieldCannotBeNull, field.Name);
					throw new InvalidDataOperationException(message, item.Rowset.DataTable, field.Field, item.UserRow);
				}
			}

			if (item.PendingAddNews != null)
			{
				foreach (ProxyRowRef reference in item.PendingAddNews)
				{
					DataItem parent = reference.ProxyRowset.ParentRow;
					if (parent != null && parent.IsAddingNew)
					{
						throw new InvalidDataOperationException(ErrorMessages.ParentRowNotCommitted, dataTable);
					}
				}
			}

			foreach (ChildRelation binding in childLinks)
			{
				// -1 means this link has no child row for the row being committed, so nothing is
				// committed through it.
				int childIndex = binding.GetChildIndex(index);
				if (childIndex != -1)
					binding.ChildRowset.CommitRow(childIndex);
			}

			if (item.StorageRow.RowState == System.Data.DataRowState.Detached)
				// This row has not been added to the storage table yet
				storage.Rows.Add(item.StorageRow);

			item.EndAddNew();
			item.ResetAttachments();
		}

		/// <summary>
		/// Same as RemoveRow, but the sink suspends this rowset for the whole removal, not only
		/// around the storage change.
		/// </summary>
		internal virtual void RemoveChild(App.Data.Rowset source, int index, bool remove, bool suspendEvents)
		{
			// Protect binding lists from access
			RowEventSink sink = session.GetCurrentThreadContext();
			if (sink != null)
			{
				sink.Suspend(this);
			}
			try
			{
				// Make changes
				this.RemoveRow(source, index, remove, suspendEvents);
			}
			finally
			{
				// Release protection
				if (sink != null)
				{
					sink.Resume();
				}
			}
		}

		/// <summary>
		/// Keeps the item's row index and its storage row's StorageIndex equal.
		/// </summary>
		internal virtual void SetRowIndex(int position, int rowIndex)
		{
			App.Data.DataItem item = (App.Data.DataItem)items[position];
			item.RowIndex = rowIndex;
			item.StorageRow.StorageIndex = rowIndex;
		}

		/// <summary>
		/// Maps an index of the given rowset into this one; the base class knows only its own
		/// indexes and gives -1 for any other rowset.
		/// </summary>
		internal virtual int IndexInRowset(App.Data.Rowset rowset, int index)
		{
			if (rowset == this)
				return index;

			return -1;
		}

		internal virtual void Clear()
		{
			this.ResetItems();
			storage.Clear();
		}

		/// <summary>
		/// Base class finds nothing; -1 means no match.
		/// </summary>
		internal virtual int FindRowIndex(object[] values)
		{
			return -1;
		}

		/// <summary>
		/// Sends the change through the filter, sort and search phases in that order. The rowset is
		/// the changed item's own rowset when the notification carries an item, and the position is
		/// the field index for a field change, -1 otherwise.
		/// </summary>
		internal virtual void ReportChanges(App.Data.Notification notification)
		{
			DataItemHandle handle = notification as DataItemHandle;
			FieldChangeEvent fieldChange = notification as FieldChangeEvent;
			App.Data.DataItem item = handle != null ? handle.Item : null;
			App.Data.Rowset rowset = item != null ? item.Rowset : this;
			int position = fieldChange == null ? -1 : fieldChange.Index;
			notification.Propagate(rowset, item, position, ActionPhase.Filter, true, false);
			notification.Propagate(rowset, item, position, ActionPhase.Sort, true, false);
			notification.Propagate(rowset, item, position, ActionPhase.Search, true, false);
		}

		internal App.Data.StorageRow GetDataRow(int index)
		{
			return ((App.Data.DataItem)items[index]).StorageRow;
		}

		/// <summary>
		/// Adds the row as already accepted, so it is Unchanged rather than Added in the storage
		/// table.
		/// </summary>
		internal App.Data.DataItem AddRow(object[] values)
		{
			return this.InsertRow(values, true);
		}

		/// <summary>
		/// The row is added to the storage table at once, with StorageIndex equal to the item
		/// count, so it becomes the last item. With accept, AcceptChanges marks it Unchanged and
		/// calculated fields are filled as for a fetched row; without it the row stays Added and no
		/// calculation runs here.
		/// </summary>
		internal App.Data.DataItem InsertRow(object[] values, bool accept)
		{
			// Create and initiate new data item and data row
			StorageRow row = (StorageRow)storage.Rows.Add(values);
			if (accept)
				row.AcceptChanges();

			row.StorageIndex = items.Count;
			row.SecondaryIndex = row.StorageIndex;
			App.Data.DataItem item = WrapRow(row);
			// A row taken in as it stands gets its calculated values as part of it.
			if (accept)
				FieldCalculator.For(this).Fetched(item);
			return item;
		}

		/// <summary>
		/// Unlike InsertRow, the storage row is created detached and stays out of the storage table
		/// until CommitRow adds it. The sequence runs in this order: add-new notifications to the
		/// data table's sources, child links attached, item wrapped and flagged as adding, defaults
		/// applied, version bumped, OnItemAdded, PrepareAddNew, TryCommitNew, then ItemAdded.
		/// Throws DisabledOperationException when adding is not allowed.
		/// </summary>
		internal App.Data.DataItem AddNewItem()
		{
			if (!AllowAddNew)
				throw new DisabledOperationException(dataTable, OperationEnum.AddNew);

			foreach (BaseDataTableSource source in dataTable.Sources)
			{
				source.NotifyAddNew();
			}

			// Create and initiate new data item and data row
			StorageRow row = (StorageRow)storage.NewRow();

			row.StorageIndex = items.Count;
			row.SecondaryIndex = row.StorageIndex;

			foreach (ChildRelation link in childLinks)
			{
				link.AttachRow(row);
			}

			this.WrapRow(row);

			// The item is read back at the position given to its storage row, which WrapRow is
			// relied on to have filled.
			App.Data.DataItem item = (DataItem)items[row.StorageIndex];
			item.IsAddingNew = true;

			this.ApplyDefaults(item.RowIndex);

			this.SyncVersion();
			this.OnItemAdded(item.RowIndex);

			item.PrepareAddNew();

			item.TryCommitNew();
			rowAdded = true;

			this.RaiseListChanged(System.ComponentModel.ListChangedType.ItemAdded, item.RowIndex, ChangeSource.None, null, null, null, null);
			return item;
		}

		/// <summary>
		/// Creation goes through a parent notification in the update phase, which yields the new
		/// item.
		/// </summary>
		internal App.Data.DataItem CreateNewItem()
		{
			App.Data.ParentNotification operation = new ParentNotification(this, ActionPhase.Update);
			operation.Run(false, ActionFlags.None);
			return operation.Item;
		}

		internal App.Data.DataItem AppendItem()
		{
			// Add the new data item or empty one (in case if all rowsets are read only)
			this.AddNewItem();

			// AddNewItem gives its row index items.Count before wrapping, so the new item is the
			// last one.
			int position = items.Count - 1;
			return (DataItem)items[position];
		}

		internal void RemoveAt(int index)
		{
			this.RemoveRow(this, index, true, false);
		}

		/// <summary>
		/// With remove, the storage row is removed outright, but only when it still sits at the
		/// same position in the storage table; otherwise the item counts as detached and references
		/// are not shifted. Without remove, the row is marked deleted and its values, captured only
		/// for a Modified row, are recorded so RestoreRow can bring it back. In both cases
		/// RemoveStorageAt drops the item and later items move up one row index.
		/// </summary>
		internal void RemoveRow(App.Data.Rowset source, int index, bool remove, bool suspendEvents)
		{
			App.Data.DataItem item = (DataItem)items[index];
			RowEventSink sink = session.GetCurrentThreadContext();
			// Only Modified rows keep their values; for other states the undo record gets null and
			// RestoreRow leaves the values as RejectChanges returns them.
			object[] values = item.StorageRow.RowState == System.Data.DataRowState.Modified ? item.StorageRow.ItemArray : null;

			bool detached = false;
			if (remove)
			{
				if (index < storage.Rows.Count && storage.Rows[index] == item.StorageRow)
				{
					if (suspendEvents && sink != null)
						sink.Suspend(this);

					try
					{
						storage.Rows.RemoveAt(index);
					}
					finally
					{
						if (suspendEvents && sink != null)
							sink.ResumeFor(source);
					}
				}
				else
					detached = true;
			}
			else
			{
				if (sink != null)
					sink.Suspend(this);

				try
				{
					item.StorageRow.Delete();
				}
				finally
				{
					if (sink != null)
						sink.ResumeFor(source);
				}
			}

			// Copy bindings here, because we will need to access to the binding rowset even after the rowset will be removed and cleaned
			System.Collections.ArrayList adjusters = new System.Collections.ArrayList();
			if (!detached)
			{
				for (int i = 0; (i < this.editLinks.Count); i++)
				{
					RowsetReference link = this.editLinks[i] as RowsetReference;
					if (link != null)
					{
						// Each adjuster is created before the item list changes and committed only
						// after the renumbering below, so the references are updated against the
						// final indexes.
						ReferenceIndexAdjuster adjuster = new ReferenceIndexAdjuster(link, source);
						adjusters.Add(adjuster);
						adjuster.ShiftPosition(index);
					}
				}
			}

			this.RemoveStorageAt(index);	// Derived should recache here

			// Update row references in all data items below the deleted data item
			for (int position = index; (position < items.Count); position++)
			{
				App.Data.DataItem current = (DataItem)items[position];
				this.SetRowIndex(position, current.RowIndex - 1);
			}

			for (int i = 0; i < adjusters.Count; i++)
			{
				ReferenceIndexAdjuster adjuster = (App.Data.ReferenceIndexAdjuster)(adjusters[i]);
				adjuster.Commit();
			}
			// Kept after the rows it deleted in the rowsets that refer to it, so it comes back first.
			if (!remove)
				Notification.RecordUndo(item, -2, values);
		}

		/// <summary>
		/// Undoes the delete of RemoveRow: the storage row and its values come back, the item
		/// takes its place again and the references to the rows after it move up.
		/// </summary>
		internal void RestoreRow(App.Data.DataItem item, object[] values)
		{
			// The item's own row index still names the position it left, so it goes back there.
			int index = item.RowIndex;
			// RejectChanges brings back the deleted row; the captured values then overwrite it
			// when they were saved.
			item.StorageRow.RejectChanges();
			if (values != null)
				item.StorageRow.ItemArray = values;
			// Items from the restored position on move down one. Example: restoring index 2 among
			// items 0 to 3 moves old items 2 and 3 to row indexes 3 and 4 before the item is
			// inserted at 2.
			for (int position = index; position < items.Count; position++)
				this.SetRowIndex(position, ((DataItem)items[position]).RowIndex + 1);
			items.Insert(index, item);
			foreach (ChildRelation link in editLinks)
			{
				RowsetReference reference = link as RowsetReference;
				// Each owner row whose reference is at or past the restored index is raised by
				// one. Example: reference values 0, 2 and 5 become 0, 3 and 6 when index 2 is
				// restored.
				for (int i = 0; reference != null && i < reference.OwnerRowset.Items.Count; i++)
				{
					StorageRow row = reference.OwnerRowset.GetDataRow(i);
					if ((int)row[reference.Index] < index)
						continue;
					// A row in edit is closed before the write and reopened after it, so the
					// shifted reference goes into its current version and not only into the
					// proposed one.
					bool editing = row.HasVersion(System.Data.DataRowVersion.Proposed);
					if (editing)
						row.EndEdit();
					row[reference.Index] = (int)row[reference.Index] + 1;
					if (editing)
						row.BeginEdit();
				}
			}
			this.RaiseListChanged(System.ComponentModel.ListChangedType.ItemAdded, index, ChangeSource.None, null, null, null, null);
		}

		/// <summary>
		/// Runs a validate action in the update phase over this rowset.
		/// </summary>
		internal void RefreshRows()
		{
			Notification notification = new ValidateAction(this, ActionPhase.Update);
			notification.Execute();
		}

		/// <summary>
		/// Only the storage rowset ends open item edits and accepts its storage table. The view
		/// storages reached through view links are accepted whether or not this is the storage
		/// rowset.
		/// </summary>
		internal void AcceptEdits(bool includeViews)
		{
			if (this.StorageRowset == this)
			{
				// The loop runs over a copy, so it stays valid if ending an edit changes
				// editingRows.
				System.Collections.ArrayList editing = new System.Collections.ArrayList(editingRows);
				foreach (App.Data.DataItem item in editing)
				{
					((System.ComponentModel.IEditableObject)item).EndEdit();
				}

				storage.AcceptChanges();
			}

			if (includeViews)
			{
				foreach (App.Data.ChildRelation link in editLinks)
				{
					App.Data.ViewLink view = link as App.Data.ViewLink;
					if (view != null)
					{
						view.ViewRowset.Storage.AcceptChanges();
					}
				}
			}	
		}

		/// <summary>
		/// Unlike AcceptEdits, everything here, view rejection included, runs only for the storage
		/// rowset. The version is bumped first, open edits are cancelled, storage changes are
		/// rejected and a Reset event is raised. Items are rebuilt from storage only when rows had
		/// been added or deleted, since those are the changes that alter the row set.
		/// </summary>
		internal void RejectEdits(bool includeViews) 
		{
			if (this.StorageRowset == this)
			{
				SyncVersion();

				System.Collections.ArrayList editing = new System.Collections.ArrayList(editingRows);
				foreach (App.Data.DataItem item in editing)
				{
					((System.ComponentModel.IEditableObject)item).CancelEdit();
				}

				// Rows added or deleted since come back or go: the items are made anew.
				bool restructured = storage.GetChanges(System.Data.DataRowState.Added | System.Data.DataRowState.Deleted) != null;
				storage.RejectChanges();
				if (restructured)
				{
					ResetItems();
					ReindexRows(false);
				}
				RaiseListChanged(System.ComponentModel.ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);

				if (includeViews)
				{
					foreach (App.Data.ChildRelation link in editLinks)
					{
						App.Data.ViewLink view = link as App.Data.ViewLink;
						if (view != null)
						{
							view.ViewRowset.RejectEdits(false);
						}
					}
				}
			}
		}

		/// <summary>
		/// Clears the item list along with the edit and error bookkeeping; errorItems ends up null,
		/// as before any error was recorded.
		/// </summary>
		internal void ResetItems()
		{
			editingRows.Clear();
			if (errorItems != null)
				errorItems.Clear();

			items.Clear();

			errorItems = null;
		}

		/// <summary>
		/// Renumbers the storage rows from 0 and wraps each into a new item, skipping deleted rows
		/// unless includeDeleted is set. Example: rows A, deleted B, C give A index 0 and C index
		/// 1. The error list is dropped first and rebuilt from the wrapped items. Non-storage
		/// rowsets return at once.
		/// </summary>
		internal void ReindexRows(bool includeDeleted)
		{
			if (this.StorageRowset != this)
				return;

			UpdateErrorState(null, true);

			int rowIndex = 0;
			for (int i = 0; i < storage.Rows.Count; i++)
			{
				StorageRow row = (StorageRow)storage.Rows[i];
				if (includeDeleted == true || row.RowState != System.Data.DataRowState.Deleted)
				{
					row.StorageIndex = rowIndex++;
					// Recreate data item
					row.SecondaryIndex = row.StorageIndex;
					App.Data.DataItem item = this.WrapRow(row);
					// Cache the data item with errors if any
					this.UpdateErrorState(item, false);
				}
			}
		}

		/// <summary>
		/// Switches to the table of the same name in another data set and points that table back at
		/// the storage rowset.
		/// </summary>
		internal void RebindStorage(System.Data.DataSet dataSet)
		{
			// Replace the storage with an existing table within the collection
			storage = (App.Data.StorageDataTable)dataSet.Tables[storage.TableName];
			storage.Rowset = this.StorageRowset;
		}

		/// <summary>
		/// Unlike RebindStorage, the new table's Rowset is left as it is.
		/// </summary>
		internal void SetStorage(App.Data.StorageDataTable table)
		{
			// Replace the storage with an existing table
			storage = table;
		}

		/// <summary>
		/// Returns the key column values of the row at index, in ColumnArray order, or null when no
		/// key columns are set.
		/// </summary>
		internal object[] GetValues(int index)
		{
			App.Data.FieldDefinition[] keyColumns = this.ColumnArray;
			if (keyColumns == null)
			{
				return null;
			}

			object[] values = new object[keyColumns.Length];
			for (int i = 0; (i < keyColumns.Length); i++)
			{
				values[i] = keyColumns[i].GetValue(index);
			}

			return values;
		}

		internal void RaiseListChanged(System.ComponentModel.ListChangedType type, int index, App.Data.ChangeSource source, App.Data.Rowset rowset, App.Data.DataItem item, App.Data.FieldDefinition column, App.Data.ChildRelation relation)
		{
			this.RaiseListChangedCore(type, index, source, rowset, item, column, relation, true);
		}

		/// <summary>
		/// With queue set and a sink on the current thread, the change is queued as a request and
		/// raised later; otherwise the item list raises it at once. Index -1 queues no item, as for
		/// a Reset.
		/// </summary>
		internal void RaiseListChangedCore(System.ComponentModel.ListChangedType type, int index, App.Data.ChangeSource source, App.Data.Rowset rowset, App.Data.DataItem item, App.Data.FieldDefinition column, App.Data.ChildRelation relation, bool queue)
		{
			if (queue)
			{
				RowEventSink sink = session.GetCurrentThreadContext();
				if (sink != null)
				{
					// The item is looked up now, while the index still refers to it.
					sink.Queue.Enqueue(new App.Data.ChangeRequest(this, index == -1 ? null : (DataItem)items[index], source, type, rowset, item, column, relation));
					return;
				}
			}
			items.NotifyListChanged(source, type, index);
		}

		/// <summary>
		/// Only Reset events are filtered. The first one clears pendingItem, sets hasPendingEdit
		/// and is raised; later Resets are suppressed until EndPendingEdit clears the flag.
		/// </summary>
		internal bool ShouldRaise(System.ComponentModel.ListChangedEventArgs args)
		{
			if (args.ListChangedType != System.ComponentModel.ListChangedType.Reset)
				return true;

			// Binding on other rowset was already canceled
			if (hasPendingEdit)
				return false;

			pendingItem = null;
			// Note that the binding on the other rowset was canceled
			hasPendingEdit = true;
			return true;
		}

		/// <summary>
		/// Both flags are read and cleared before any edit call, so events raised by EndEdit or
		/// BeginEdit see no pending edit. When a pending item exists and is not suspended, and the
		/// current item is missing, suspended or on another storage row, the current edit ends and
		/// the pending item goes into edit.
		/// </summary>
		internal void EndPendingEdit()
		{
			App.Data.DataItem item = pendingItem;
			bool pending = hasPendingEdit;

			// Prepare before the events is fired
			pendingItem = null;
			hasPendingEdit = false;

			if (pending && item != null && !item.IsSuspended)
			{
				// Restore the editig item for the detail rowset
				if (currentItem == null || currentItem.IsSuspended || item.StorageRow != currentItem.StorageRow)
				{
					if (currentItem != null && !currentItem.IsSuspended)
						((System.ComponentModel.IEditableObject)currentItem).EndEdit();

					((System.ComponentModel.IEditableObject)item).BeginEdit();
				}
			}
		}

		/// <summary>
		/// Asks the data table to notify its sources ahead of an add-new.
		/// </summary>
		internal void RefreshView()
		{
			dataTable.NotifyPreAddNew();
		}
		#region IListSource 

		bool System.ComponentModel.IListSource.ContainsListCollection
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Binding sees the item list itself, not a copy.
		/// </summary>
		System.Collections.IList System.ComponentModel.IListSource.GetList()
		{
			return items;
		}
		#endregion

		internal void AddEditLink(App.Data.ChildRelation link)
		{
			if (editLinks.IndexOf(link) < 0)
				editLinks.Add(link);
		}

		internal void AddLinkedRowset(App.Data.Rowset rowset)
		{
			if (linkedRowsets.IndexOf(rowset) < 0)
				linkedRowsets.Add(rowset);
		}

		/// <summary>
		/// A relation can be registered on both sides when its parent and child rowsets are both
		/// this rowset.
		/// </summary>
		internal void RegisterRelation(App.Data.Relation2 relation)
		{
			if (relation.ParentRowset == this)
				childRelations.AddRelation(relation);
			if (relation.ChildRowset == this)
				parentRelations.AddRelation(relation);
		}

		/// <summary>
		/// An empty name selects the first parent relation; null comes back when no parent relation
		/// matches or there are none.
		/// </summary>
		internal App.Data.Relation2 FindRelation(string name)
		{
			int parent = name.Length == 0 ? 0 : parentRelations.FindByName(name);
			if (parent < 0 || parent >= parentRelations.Count)
				return null;
			return parentRelations[parent];
		}

		/// <summary>
		/// Parent relations are searched first, then child relations. An empty name takes the first
		/// parent relation when one exists, else looks for a child relation named with the empty
		/// string.
		/// </summary>
		internal App.Data.Rowset FindRowset(string name)
		{
			int parent = name.Length == 0 ? 0 : parentRelations.FindByName(name);
			if (parent != -1 && parent < parentRelations.Count)
				return parentRelations[parent].ParentRowset;

			parent = childRelations.FindByName(name);
			if (parent != -1)
				return childRelations[parent].ChildRowset;

			return null;
		}

		/// <summary>
		/// Same search as FindRowset with the sides swapped: child relations first, and an empty
		/// name takes the first child relation.
		/// </summary>
		internal App.Data.Rowset FindRowsetByRelation(string name)
		{
			int row = name.Length == 0 ? 0 : childRelations.FindByName(name);
			if (row != -1 && row < childRelations.Count)
				return childRelations[row].ChildRowset;

			row = parentRelations.FindByName(name);
			if (row != -1)
				return parentRelations[row].ParentRowset;

			return null;
		}

		/// <summary>
		/// A parent relation match gives the parent's index; a child relation match gives the first
		/// child index. -1 when nothing matches or the child has no rows.
		/// </summary>
		internal int FindRelationIndex(string name, int index)
		{
			int parent = name.Length == 0 ? 0 : parentRelations.FindByName(name);
			if (parent != -1 && parent < parentRelations.Count)
			{
				return parentRelations[parent].GetParentIndex(index);
			}

			parent = childRelations.FindByName(name);
			if (parent != -1)
			{
				int[] row = childRelations[parent].GetChildIndexes(index);
				if (row != null && row.Length != 0)
					return row[0];
			}

			return -1;
		}

		/// <summary>
		/// Child relations are searched before parent relations; an empty array, never null, comes
		/// back when no relation matches.
		/// </summary>
		internal int[] FindRelationIndexes(string name, int index)
		{
			int row = name.Length == 0 ? 0 : childRelations.FindByName(name);
			if (row != -1 && row < childRelations.Count)
				return childRelations[row].GetChildIndexes(index);

			row = parentRelations.FindByName(name);
			if (row != -1)
			{
				return parentRelations[row].GetParentIndexes(index);
			}

			return new int[0];
		}

		/// <summary>
		/// Records the session version right after incrementing it, so this rowset's stamp equals
		/// the newest version.
		/// </summary>
		internal void SyncVersion()
		{
			session.IncrementVersion();
			changeStamp = session.Version;
		}

		/// <summary>
		/// DBNull comes back as -2; any other value must be a boxed long.
		/// </summary>
		internal long GetInt64Value(int row, int column)
		{
			object value = this.GetDataRow(row)[column];
			if (value == System.Convert.DBNull)
				return -2;

			return (long)value;
		}

		/// <summary>
		/// Reference columns always live on the storage rowset, so other rowsets forward the call.
		/// The returned index is the column's position among reference columns; the name may still
		/// be changed by CreateStorage to avoid duplicates.
		/// </summary>
		internal int AddRefColumn(string name, System.Type type)
		{
			if (this.StorageRowset != this)
				return StorageRowset.AddRefColumn(name, type);

			refNames.Add(name);
			refTypes.Add(type);

			return (refTypes.Count - 1);
		}

		/// <summary>
		/// Example: with two reference columns already registered, the new column is named with the
		/// prefix followed by "2" and gets index 2.
		/// </summary>
		internal int AddAutoRefColumn(System.Type type)
		{
			if (this.StorageRowset != this)
				return StorageRowset.AddAutoRefColumn(type);

			int count = refTypes.Count;

			return AddRefColumn(RefColumnPrefix + count.ToString(CultureInfo.InvariantCulture), type);
		}

		internal void CreateStorage(System.Data.DataSet dataSet)
		{
			int index;
			string baseName;
			int suffix;
			string upperName;
			bool duplicate;
			int other;
			// Makes reference names unique without regard to case. Example: "Id" then "ID" turns
			// the second into "ID_0"; a second retry uses "_1", and so on. The suffix always goes
			// on the original name, never on an already suffixed one.
			for (index = 0; index < refNames.Count; index++)
			{
				baseName = (string)refNames[index];
				suffix = 0;
				while (true)
				{
					upperName = ((string)refNames[index]).ToUpper(CultureInfo.InvariantCulture);
					duplicate = false;
					for (other = 0; other < index; other++)
					{
						if (upperName == ((string)this.refNames[other]).ToUpper(CultureInfo.InvariantCulture))
						{
							this.refNames[index] = baseName + "_" + suffix.ToString(CultureInfo.InvariantCulture);
							duplicate = true;
							break;
						}
					}

					if (!duplicate)
						break;

					suffix++;
				}
			}

			// Example: for "Orders" with "Orders" and "Orders_1" already in the data set, the
			// storage table is named "Orders_2".
			string storageName = this.tableName;
			int counter = 1;
			// Select nodes with the same name from different tables should have different storage table names
			// Create unique storage name
			while (dataSet.Tables.IndexOf(storageName) != -1)
				storageName = this.tableName + "_" + (counter++).ToString(CultureInfo.InvariantCulture);

			storage = new StorageDataTable(storageName, this);

			// Storage columns are added in reference column order, so reference index i is storage
			// column i.
			int i;
			for (i = 0; i < refTypes.Count; i++)
			{
				string name = (string)refNames[i];
				System.Type type = (System.Type)refTypes[i];
				storage.Columns.Add(name, type);
			}

			//bidning or effective binding DataTable types could be different, so we need to set the key after the snapshot columns were set up
			App.Data.FieldDefinition field;
			System.Collections.IEnumerator enumerator = columns.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					field = (App.Data.FieldDefinition)enumerator.Current;
					if (field is App.Data.ColumnField)
					{
						App.Data.ColumnField columnField = (App.Data.ColumnField)field;
						System.Data.DataColumn dataColumn = storage.Columns[columnField.StorageColumn];
						dataColumn.Unique = columnField.IsUnique;

						// Only client-side auto increment is set up on the storage column, with
						// the schema's seed and step.
						if (columnField.SchemaField.AutoIncrement == AutoIncrementEnum.Client || columnField.SchemaField.AutoIncrement == AutoIncrementEnum.ClientAndServer)
						{
							dataColumn.AutoIncrement = true;
							dataColumn.AutoIncrementSeed = columnField.SchemaField.AutoIncrementSeed;
							dataColumn.AutoIncrementStep = columnField.SchemaField.AutoIncrementStep;
						}
					}
				}
			}
			finally
			{
				System.IDisposable disposable = enumerator as System.IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}

			// The table joins the data set only after all columns and column settings are in
			// place.
			dataSet.Tables.Add(storage);

			if (tableName.Length == 0)
				tableName = storage.TableName;
		}

		/// <summary>
		/// Each view is kept once; the list is created on first use.
		/// </summary>
		internal void AddView(App.Data.BoundView view)
		{
			if (dependentViews == null)
				dependentViews = new System.Collections.ArrayList();

			if (dependentViews.IndexOf(view) == -1)
				dependentViews.Add(view);
		}

		internal void RemoveView(App.Data.BoundView view)
		{
			if (dependentViews == null)
				return;

			int index = dependentViews.IndexOf(view);
			if (index != -1)
				dependentViews.RemoveAt(index);
		}

		/// <summary>
		/// Both outputs start empty: a Table fills only name, a TableView fills its name and, when
		/// it has a diagram, the diagram name; any other schema type leaves both empty.
		/// </summary>
		internal void GetTableNames(out string diagramName, out string name)
		{
			diagramName = "";
			name = "";
			if (baseTable is App.Data.SchemaObjects.Table)
			{
				name = ((App.Data.SchemaObjects.Table)baseTable).Name;
				return;
			}

			if (baseTable is App.Data.SchemaObjects.TableView)
			{
				App.Data.SchemaObjects.TableView view = (App.Data.SchemaObjects.TableView)baseTable;
				App.Data.SchemaObjects.Diagram diagram = view.Diagram;
				if (diagram != null)
				{
					diagramName = diagram.Name;
				}

				name = view.Name;
			}
		}

		/// <summary>
		/// A null item drops the whole list. Otherwise the item is removed when clear is set or it
		/// has neither a row error nor a field error, and added once when it has errors.
		/// </summary>
		internal void UpdateErrorState(App.Data.DataItem item, bool clear)
		{
			if (item == null)
			{
				errorItems = null;
				return;
			}

			string rowError = item.StorageRow.RowError;
			System.Collections.ArrayList fieldErrors = item.FieldErrors;
			if (clear || ((rowError == null || rowError.Length == 0) && (fieldErrors == null || fieldErrors.Count == 0)))
			{
				if (errorItems != null)
				{
					int index = errorItems.IndexOf(item);
					if (index != -1)
						errorItems.RemoveAt(index);
				}
			}
			else
			{
				if (errorItems == null)
					errorItems = new System.Collections.ArrayList();

				if (errorItems.IndexOf(item) == -1)
					errorItems.Add(item);
			}
		}

		/// <summary>
		/// Asks every child link, without stopping at the first change.
		/// </summary>
		internal bool HasChanges()
		{
			bool changed = false;
			foreach (App.Data.ChildRelation link in childLinks)
			{
				if (link.HasChanges())
				{
					changed = true;
				}
			}

			return changed;
		}

		internal void ClearChildIndex()
		{
			foreach (App.Data.ChildRelation link in childLinks)
			{
				link.SetPosition(-1);
			}
		}

		/// <summary>
		/// Walks the child tree depth first; at each level reference links are collected (only the
		/// required ones when requiredOnly) before descending, and every child rowset is visited
		/// whatever kind of link leads to it.
		/// </summary>
		internal void CollectRequired(System.Collections.ArrayList list, bool requiredOnly)
		{
			foreach (App.Data.ChildRelation link in childLinks)
			{
				if (link is RowsetReference)
				{
					if (!requiredOnly || link.Required)
					{
						list.Add(link);
					}
				}

				link.ChildRowset.CollectRequired(list, requiredOnly);
			}
		}

		/// <summary>
		/// Returns null, not an empty list, when no child link is an OptionalLink.
		/// </summary>
		internal System.Collections.IList CollectLinks()
		{
			System.Collections.IList links = null;
			foreach (App.Data.ChildRelation link in childLinks)
			{
				if (link is OptionalLink)
				{
					if (links == null)
						links = new System.Collections.ArrayList();

					links.Add(link);
				}
			}

			return links;
		}

		//abstract methods
		internal abstract void PrepareRows();

		/// <summary>
		/// Derived classes build the item for a storage row; AddNewItem and ReindexRows expect it
		/// to sit at the row's StorageIndex afterwards.
		/// </summary>
		internal abstract App.Data.DataItem WrapRow(App.Data.StorageRow row);

		internal abstract void RemoveStorageAt(int index);

		#endregion Methods
	}

	/// <summary>
	/// Field definitions of one rowset, in column order; each column's position is the index it was
	/// attached with.
	/// </summary>
	internal class ColumnCollection : System.Collections.CollectionBase // of FieldDefinition
	{
		private App.Data.Rowset rowset;

		internal App.Data.FieldDefinition this[int index]
		{
			get
			{
				return (FieldDefinition)this.List[index];
			}
		}

		/// <summary>
		/// The name must exist, since the position from FindColumnIndex is used as is.
		/// </summary>
		internal App.Data.FieldDefinition GetColumn(string name)
		{
			return (FieldDefinition)this.List[FindColumnIndex(name)];
		}

		/// <summary>
		/// Case-insensitive match under the invariant culture; the first match wins and -1 means
		/// none.
		/// </summary>
		internal int FindColumnIndex(string name)
		{
			for (int i = 0; i < this.Count; i++)
			{
				if (String.Compare(this[i].Name, name, true, CultureInfo.InvariantCulture) == 0)
				{
					return i;
				}
			}

			return -1;
		}

		/// <summary>
		/// The column is attached after being added, so Count - 1 is its own position.
		/// </summary>
		internal void AddColumn(App.Data.FieldDefinition column)
		{
			this.List.Add(column);
			column.Attach(rowset, this.Count - 1);
		}

		/// <summary>
		/// Builds each field's cache; Bind calls this before CreateStorage and constraint checks.
		/// </summary>
		internal void InitializeColumns()
		{
			// Ensure the caches
			FieldDefinition field;
			System.Collections.IEnumerator enumerator = this.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					field = ((FieldDefinition)(enumerator.Current));
					field.EnsureCache();
				}
			}
			finally
			{
				System.IDisposable disposable = enumerator as System.IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// Checks the caches built by InitializeColumns; CompleteChanges calls it only when
		/// verifying.
		/// </summary>
		internal void FinishColumns()
		{
			// Verify created caches
			FieldDefinition field;
			System.Collections.IEnumerator enumerator = this.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					field = ((FieldDefinition)(enumerator.Current));
					field.VerifyCache();
				}
			}
			finally
			{
				System.IDisposable disposable = enumerator as System.IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// Passes the same row position to every field.
		/// </summary>
		internal void NotifyColumns(int position)
		{
			FieldDefinition field;
			System.Collections.IEnumerator enumerator = this.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					field = ((FieldDefinition)(enumerator.Current));
					field.SetPosition(position);
				}
			}
			finally
			{
				System.IDisposable disposable = enumerator as System.IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// Returns the first lookup field fed by the given source column; a null relation matches
		/// any link.
		/// </summary>
		internal App.Data.ChildRelationInfo FindLookup(App.Data.FieldDefinition column, App.Data.ChildRelation relation)
		{
			FieldDefinition field;
			ChildRelationInfo lookup;
			System.Collections.IEnumerator enumerator = this.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					field = ((App.Data.FieldDefinition)(enumerator.Current));
					lookup = field as ChildRelationInfo;
					if (lookup != null)
					{
						if (lookup.SourceColumn == column)
						{
							if (relation == null || (lookup.Link == relation))
							{
								return lookup;
							}
						}
					}
				}
			}
			finally
			{
				System.IDisposable disposable = enumerator as System.IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}

			return null;
		}

		/// <summary>
		/// The result lines up with the input columns, holding null where a column has no lookup;
		/// null or empty input gives null.
		/// </summary>
		internal App.Data.ChildRelationInfo[] FindLookups(App.Data.FieldDefinition[] columns, App.Data.ChildRelation relation)
		{
			if (columns == null || columns.Length == 0)
			{
				return null;
			}

			ChildRelationInfo[] lookups = new ChildRelationInfo[columns.Length];
			int found = 0;
			for (int i = 0; (i < columns.Length); i++)
			{
				ChildRelationInfo lookup = FindLookup(columns[i], relation);
				if (lookup != null)
				{
					found++;
				}

				lookups[i] = lookup;
			}

			if (lookups.Length == 0)
			{
				return null;
			}

			if (lookups.Length < columns.Length)
			{
				ChildRelationInfo[] resized = new ChildRelationInfo[lookups.Length];
				System.Array.Copy(resized, lookups, lookups.Length);
				lookups = resized;
			}

			return lookups;
		}

		internal ColumnCollection(App.Data.Rowset rowset)
		{
			this.rowset = rowset;
		}
	}

	/// <summary>
	/// Relations kept in registration order; FindByName gives the first case-insensitive match
	/// under the invariant culture, or -1.
	/// </summary>
	internal class RelationCollection : System.Collections.CollectionBase // of Relation2
	{
		internal App.Data.Relation2 this[int index]
		{
			get
			{
				return (App.Data.Relation2)this.List[index];
			}
		}

		internal int FindByName(string name)
		{
			for (int i = 0; i < this.Count; i++)
			{
				if (String.Compare(this[i].RelationName, name, true, CultureInfo.InvariantCulture) == 0)
				{
					return i;
				}
			}

			return -1;
		}

		internal void AddRelation(App.Data.Relation2 relation)
		{
			this.List.Add(relation);
		}
	}

	/// <summary>
	/// A named link between a parent and a child rowset; derived classes map row indexes between
	/// the two sides.
	/// </summary>
	internal abstract class Relation2
	{
		protected App.Data.Rowset parentRowset;
		protected App.Data.Rowset childRowset;
		protected string relationName = "";

		internal Relation2(App.Data.Rowset parent, App.Data.Rowset child, string relationName)
		{
			parentRowset = parent;
			childRowset = child;
			this.relationName = relationName;
		}

		internal App.Data.Rowset ParentRowset
		{
			get
			{
				return parentRowset;
			}
		}

		internal App.Data.Rowset ChildRowset
		{
			get
			{
				return childRowset;
			}
		}

		internal string RelationName
		{
			get
			{
				return relationName;
			}
		}

		//abstract methods
		internal abstract void Refresh();

		internal abstract int GetParentIndex(int index);

		internal abstract int[] GetParentIndexes(int index);

		internal abstract int[] GetChildIndexes(int index);

		internal abstract void LinkItems(App.Data.DataItem parent, App.Data.DataItem child);

		internal abstract System.Collections.ICollection GetChildRows();
		internal abstract System.Collections.ICollection GetParentRows();
	}
}
