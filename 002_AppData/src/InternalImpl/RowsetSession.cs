/*
 * Holds the rowsets registered with one data set and applies session-wide operations to each of
 * them: rejecting or cancelling edits, rebuilding items from storage, switching storage data sets
 * and clearing. It keeps two System.Data data sets whose constraint checking is switched together,
 * and a version counter. Per-thread RowEventSink contexts carry the current action flags. Undo
 * entries gathered during a batch are committed when batching ends, and change notices are limited
 * to one per rowset for the current row. Locking uses the session object itself as the monitor.
 */
namespace App.Data.InternalImpl {
    public class RowsetSession {
        private C1DataSet dataSet;
        private System.Collections.ArrayList rowsets = new System.Collections.ArrayList();
        /// <summary>
        /// Starts in AdoNet mode and is copied from the data set each time SetRowsetsMode runs.
        /// </summary>
        private ListChangedFlags notificationMode = ListChangedFlags.AdoNet;
        private System.Data.DataSet sessionDataSet;
        private System.Data.DataSet internalDataSet;
        private bool isBatching;
        private bool isRestoring;
        private System.Collections.ArrayList threadContexts = new System.Collections.ArrayList();
        private System.Threading.Thread ownerThread;
        private UndoLog undoLog = new UndoLog();
        private System.Collections.Stack stateStack;
        /// <summary>
        /// Rowsets already notified since the current row was set; cleared by BeginCurrentRow and
        /// EndCurrentRow.
        /// </summary>
        private System.Collections.ArrayList notifiedRowsets = new System.Collections.ArrayList();
        private StorageRow currentRow;
        private long version;
        internal RowsetSession(C1DataSet dataSet, System.Data.DataSet sessionDataSet, System.Data.DataSet internalDataSet) {
            this.dataSet = dataSet;
            this.sessionDataSet = sessionDataSet;
            this.internalDataSet = internalDataSet;
        }
        /// <summary>
        /// A rowset already registered is not added again, so each appears once.
        /// </summary>
        internal void AddRowset(Rowset row) {
            /// <summary>
            ///   Registers dependent entity in the collection of entities
            /// </summary>
            /// <param name="row">Dependent entity class to register</param>
            if (rowsets.IndexOf(row) == -1)
                rowsets.Add(row);
        }
        /// <summary>
        /// Passes the flag to every rowset, then takes the notification mode from the data set when
        /// one is attached.
        /// </summary>
        internal void SetRowsetsMode(bool enabled) {
            foreach (Rowset rowset in rowsets)
                rowset.CompleteChanges(enabled);
            if (dataSet != null)
                notificationMode = dataSet.NotificationMode;
        }
        /// <summary>
        /// Resets every rowset and detaches the data set, but keeps the rowsets registered.
        /// </summary>
        internal void ReleaseRowsets() {
            foreach (Rowset rowset in rowsets)
                rowset.ResetState();
            dataSet = null;
        }
        internal void RejectChanges() {
            Lock();
            try {
                foreach (Rowset rowset in rowsets)
                    rowset.RejectEdits(false);
            } finally {
                Unlock();
            }
        }
        /// <summary>
        /// Constraint checking is off and IsRestoring is set while edits are dropped and items
        /// rebuilt. Both are put back in finally, even if a rowset throws.
        /// </summary>
        internal void CancelChanges() {
            bool enforceConstraints = EnforceConstraints;
            Lock();
            try {
                bool wasRestoring = isRestoring;
                EnforceConstraints = false;
                isRestoring = true;
                try {
                    foreach (Rowset rowset in rowsets)
                        rowset.RejectEdits(false);
                    RestoreObjectsFromStorage(false);
                } finally {
                    isRestoring = wasRestoring;
                    EnforceConstraints = enforceConstraints;
                }
                // The Reset notices go out after the flags are restored, still under the lock.
                foreach (Rowset rowset in rowsets)
                    rowset.RaiseListChanged(System.ComponentModel.ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
            } finally {
                Unlock();
            }
        }
        /// <summary>
        /// Every rowset's items are reset before any rowset is reindexed, so no reindex runs while
        /// another rowset still holds its old items.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        public void RestoreObjectsFromStorage(bool includeDeletedRows) {
            foreach (Rowset rowset in rowsets)
                rowset.ResetItems();
            foreach (Rowset rowset in rowsets)
                rowset.ReindexRows(includeDeletedRows);
        }
        /// <summary>
        /// Each rowset moves to the new data set that corresponds to the old one holding its
        /// storage table. Rowsets in neither old data set are left as they are.
        /// </summary>
        internal void ReplaceDataSets(System.Data.DataSet newSessionDataSet, System.Data.DataSet newInternalDataSet) {
            foreach (Rowset rowset in rowsets) {
                if (sessionDataSet.Tables.IndexOf(rowset.Storage) != -1)
                    rowset.RebindStorage(newSessionDataSet);
                else if (internalDataSet.Tables.IndexOf(rowset.Storage) != -1)
                    rowset.RebindStorage(newInternalDataSet);
            }
            // The fields change only after the loop, because it looks each table up in the old
            // data sets.
            sessionDataSet = newSessionDataSet;
            internalDataSet = newInternalDataSet;
            RestoreObjectsFromStorage(false);
        }
        /// <summary>
        /// Refreshes change state, announces a reset on every rowset, and then drops dependent
        /// views whose parent row is suspended.
        /// </summary>
        internal void PrepareRowsets() {
            UpdateVersions();
            foreach (Rowset rowset in rowsets)
                rowset.RaiseListChanged(System.ComponentModel.ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
            bool viewRemoved;
            foreach (Rowset rowset in rowsets) {
                viewRemoved = true;
                // After each removal the scan breaks out and starts over, since the view
                // collection has changed while being enumerated.
                while (viewRemoved) {
                    viewRemoved = false;
                    if (rowset.DependentViews != null) {
                        foreach (BoundView view in rowset.DependentViews) {
                            if (view.ParentRow != null && view.ParentRow.IsSuspended) {
                                rowset.RemoveView(view);
                                viewRemoved = true;
                                break;
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Constraint checking is off during clearing and restored in finally.
        /// </summary>
        internal void ClearAll() {
            bool enforceConstraints = EnforceConstraints;
            EnforceConstraints = false;
            try {
                foreach (Rowset rowset in rowsets) {
                    rowset.Clear();
                    if (rowset.DiagramBinding != null)
                        rowset.DiagramBinding.Clear();
                }
            } finally {
                EnforceConstraints = enforceConstraints;
            }
        }
        internal void ResetViews() {
            foreach (Rowset rowset in rowsets) {
                if (rowset.DiagramBinding != null)
                    rowset.DiagramBinding.Clear();
            }
        }
        /// <summary>
        /// Uses Monitor on this object, so the same thread may lock again. Each Lock needs a
        /// matching Unlock on that thread.
        /// </summary>
        internal void Lock() {
            System.Threading.Monitor.Enter(this);
        }
        internal void Unlock() {
            System.Threading.Monitor.Exit(this);
        }
        /// <summary>
        /// At long.MaxValue the counter wraps to 0, and every rowset's ChangeStamp is set to 0
        /// before HasChanges is called on it.
        /// </summary>
        internal void IncrementVersion() {
            if (version >= long.MaxValue) {
                version = 0L;
                foreach (Rowset rowset in rowsets) {
                    rowset.ChangeStamp = version;
                    rowset.HasChanges();
                }
            } else
                version++;
        }
        /// <summary>
        /// HasChanges is called on every rowset without stopping early; the result is true if any
        /// returned true.
        /// </summary>
        internal bool UpdateVersions() {
            bool changed = false;
            foreach (Rowset rowset in rowsets) {
                if (rowset.HasChanges())
                    changed = true;
            }
            return changed;
        }
        internal void BeginCurrentRow(StorageRow row) {
            currentRow = row;
            notifiedRowsets.Clear();
        }
        internal void EndCurrentRow() {
            currentRow = null;
            notifiedRowsets.Clear();
        }
        /// <summary>
        /// Between BeginCurrentRow calls, a rowset is notified only once. For example, two calls
        /// for the same rowset raise a single ListChanged, and the second is dropped.
        /// </summary>
        internal void NotifyChanged(Rowset rowset, System.ComponentModel.ListChangedType changeType, int index, ChangeSource source, Rowset sourceRowset, DataItem item, FieldDefinition field, ChildRelation relation) {
            if (!notifiedRowsets.Contains(rowset)) {
                rowset.RaiseListChanged(changeType, index, source, sourceRowset, item, field, relation);
                notifiedRowsets.Add(rowset);
            }
        }
        /// <summary>
        /// Records the calling thread as ownerThread each time, so it holds the thread that
        /// registered last.
        /// </summary>
        internal void RegisterThreadContext(RowEventSink context) {
            threadContexts.Add(context);
            ownerThread = System.Threading.Thread.CurrentThread;
        }
        internal void UnregisterThreadContext(RowEventSink context) {
            threadContexts.Remove(context);
        }
        /// <summary>
        /// Returns the first registered context whose OwnerThread is the calling thread, or null.
        /// </summary>
        internal RowEventSink GetCurrentThreadContext() {
            System.Threading.Thread thread = System.Threading.Thread.CurrentThread;
            foreach (RowEventSink context in threadContexts) {
                if (context.OwnerThread == thread)
                    return context;
            }
            return null;
        }
        /// <summary>
        /// With no context for the calling thread, reading gives None and writing is ignored.
        /// </summary>
        internal ActionFlags CurrentState {
            get {
                RowEventSink context = GetCurrentThreadContext();
                if (context == null)
                    return ActionFlags.None;
                return context.Flags;
            }
            set {
                RowEventSink context = GetCurrentThreadContext();
                if (context == null)
                    return;
                context.Flags = value;
            }
        }
        /// <summary>
        /// The stack is created on first use and holds the previous state, which PopState restores.
        /// </summary>
        internal void PushState(ActionFlags state) {
            if (stateStack == null)
                stateStack = new System.Collections.Stack();
            stateStack.Push(CurrentState);
            CurrentState = state;
        }
        /// <summary>
        /// Popping with nothing pushed does nothing.
        /// </summary>
        internal void PopState() {
            if (stateStack == null || stateStack.Count == 0)
                return;
            CurrentState = (ActionFlags)stateStack.Pop();
        }
        internal void RecordUndo(UndoLog log) {
            undoLog.Append(log);
        }
        /// <summary>
        /// Returns a new list each time; changing it does not change the registered rowsets.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        public System.Collections.IList IRowsets {
            get {
                System.Collections.ArrayList result = new System.Collections.ArrayList();
                foreach (Rowset rowset in rowsets) {
                    result.Add(rowset);
                }
                return result;
            }
        }
        internal C1DataSet DataSet {
            get { return dataSet; }
            set { dataSet = value; }
        }
        /// <summary>
        /// The live list, unlike IRowsets.
        /// </summary>
        internal System.Collections.ArrayList Rowsets {
            get { return rowsets; }
        }
        internal bool IsBatching {
            get { return isBatching; }
            // When a batch ends with undo entries pending, the calling thread's own log is
            // appended and detached from its context. The combined log is then handed to a
            // commit-phase UndoAction, cleared, and the action run, all under the lock.
            set {
                Lock();
                try {
                    bool batchEnded = isBatching && !value;
                    isBatching = value;
                    if (batchEnded && undoLog.Count != 0) {
                        RowEventSink context = GetCurrentThreadContext();
                        if (context != null && context.UndoLog != null) {
                            RecordUndo(context.UndoLog);
                            context.UndoLog = null;
                        }
                        UndoAction action = new UndoAction(this, undoLog, ActionPhase.Commit);
                        undoLog.Clear();
                        action.Run();
                    }
                } finally {
                    Unlock();
                }
            }
        }
        internal bool IsRestoring {
            get { return isRestoring; }
            set { isRestoring = value; }
        }
        public ListChangedFlags NotificationMode {
            get { return notificationMode; }
            set { notificationMode = value; }
        }
        /// <summary>
        /// Reads the session data set only, but writes both, so the two stay in step when set
        /// through here.
        /// </summary>
        internal bool EnforceConstraints {
            get { return sessionDataSet.EnforceConstraints; }
            set {
                sessionDataSet.EnforceConstraints = value;
                internalDataSet.EnforceConstraints = value;
            }
        }
        internal long Version {
            get { return version; }
        }
        internal StorageRow CurrentRow {
            get { return currentRow; }
        }
    }
}
