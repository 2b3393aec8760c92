/*
 * Links each row of an owner rowset to a row of a referenced rowset by keeping that row's position
 * in the owner row's Index column, and wraps a rowset's rows as a read-only collection.
 * ParentRelationNode copies key values between a child row and the referenced row, and at resolve
 * time either commits a deferred new referenced row or merges it into an existing row with the
 * same key. TimestampRelationNode recomputes its stored position only when the owner row's
 * timestamp column falls behind the newest change stamp up the node chain. Child nodes receive the
 * referenced row as their child row in both propagation and resolution.
 */
namespace App.Data {
    /// <summary>
    /// Relation node whose stored Index is the referenced row's position in ChildRowset.Items. It
    /// copies key columns in both directions and can collapse a duplicate new row into an existing
    /// one.
    /// </summary>
    internal class ParentRelationNode : RelationNode {
        /// <summary>
        /// A row of the owner rowset points at a row of the referenced rowset through the integer
        /// stored in column Index, which is that row's position in the referenced rowset's Items.
        /// </summary>
        internal ParentRelationNode(Rowset ownerRowset, Rowset referencedRowset, App.Data.SchemaObjects.TableView entity,
                    int rowNoOrdinal, System.Data.DataRelation referencedRelation, string refName) :
            base(ownerRowset, referencedRowset, entity, rowNoOrdinal, referencedRelation) {
            RelationName = refName;
        }
        /// <summary>
        /// Reports the relation as required for every row.
        /// </summary>
        internal override bool Required {
            get { return true; }
        }
        /// <summary>
        /// The timestamp here is the referenced rowset's ChangeStamp, whatever the row. A
        /// TimestampRelationNode below this one uses it as a lower bound through ParentNode.
        /// </summary>
        internal override long ComputeTimestamp(int rowIndex) {
            return ChildRowset.ChangeStamp;
        }
        /// <summary>
        /// Fills in key values between childRow and the referenced row of owner row rowIndex, then
        /// lets every child node do the same against that referenced row. A null childRow skips the
        /// copy, but child nodes still run.
        /// </summary>
        internal override void PropagateValues(int rowIndex, StorageRow childRow) {
            StorageRow ownerRow = OwnerRowset.GetDataRow(rowIndex);
            SimpleTable2 referencedTable = (SimpleTable2)ChildRowset;
            int referencedIndex = (int)ownerRow[Index];
            DataItem referencedItem = (DataItem)referencedTable.Items[referencedIndex];
            StorageRow referencedRow = referencedItem.StorageRow;
            if (childRow != null) {
                // Chooses the copy direction. When the referenced rowset's storage is the
                // relation's parent table, childRow supplies ChildColumns and the referenced row
                // receives ParentColumns; otherwise the roles swap.
                bool isParentTable = StorageRelation.ParentTable == ChildRowset.Storage;
                for (int i = 0; i < StorageRelation.ParentColumns.Length; i++) {
                    System.Data.DataColumn sourceColumn = isParentTable ? StorageRelation.ChildColumns[i] : StorageRelation.ParentColumns[i];
                    System.Data.DataColumn targetColumn = isParentTable ? StorageRelation.ParentColumns[i] : StorageRelation.ChildColumns[i];
                    // A non-empty value in childRow overwrites the referenced row; only when it is
                    // empty does a non-empty referenced value flow back. For example, child 5 and
                    // referenced empty gives referenced 5; child empty and referenced 7 gives
                    // child 7; both empty changes nothing.
                    if (!ExpressionUtil.IsEmpty(childRow[sourceColumn]))
                        referencedRow[targetColumn] = childRow[sourceColumn];
                    else if (!ExpressionUtil.IsEmpty(referencedRow[targetColumn]))
                        childRow[sourceColumn] = referencedRow[targetColumn];
                }
            }
            // The referenced row becomes the child row of each nested node, so values move down
            // the chain one level at a time.
            for (int i = 0; i < Children.Count; i++) {
                RelationNode childNode = (RelationNode)Children[i];
                childNode.PropagateValues(rowIndex, referencedRow);
            }
        }
        /// <summary>
        /// Completes a deferred add-new on the referenced row. If no row with the same key exists,
        /// the row is committed as new; if one does, the owner is re-pointed at it and the
        /// duplicate is removed. Child nodes then resolve against the referenced row.
        /// </summary>
        internal override void ResolveChildRow(int rowIndex, StorageRow childRow) {
            DataItem ownerItem = (DataItem)OwnerRowset.Items[rowIndex];
            StorageRow ownerRow = ownerItem.StorageRow;
            SimpleTable2 referencedTable = (SimpleTable2)ChildRowset;
            int referencedIndex = (int)ownerRow[Index];
            DataItem referencedItem = (DataItem)referencedTable.Items[referencedIndex];
            StorageRow referencedRow = referencedItem.StorageRow;
            // Only a row whose add-new was left to the owner's commit is merged or committed
            // here; other rows only pass the resolve down to child nodes.
            if (referencedItem.IsAddNewDeferred) {
                // Unlike PropagateValues, every key column is copied from childRow, even empty
                // ones, so the key reflects the child exactly. SyncVersion then runs on the
                // referenced table.
                if (childRow != null) {
                    bool isParentTable = StorageRelation.ParentTable == ChildRowset.Storage;
                    for (int i = 0; i < StorageRelation.ParentColumns.Length; i++) {
                        if (isParentTable)
                            referencedRow[StorageRelation.ParentColumns[i]] = childRow[StorageRelation.ChildColumns[i]];
                        else
                            referencedRow[StorageRelation.ChildColumns[i]] = childRow[StorageRelation.ParentColumns[i]];
                    }
                    referencedTable.SyncVersion();
                }
                // Searches for another row carrying the same key values. A null or empty key array
                // skips the search and forces the add-new path.
                int existingIndex = -1;
                object[] keyValues = referencedTable.GetValues(referencedIndex);
                if (keyValues != null && keyValues.Length != 0)
                    existingIndex = referencedTable.FindRowIndex(keyValues);
                StorageRow existingRow = null;
                if (existingIndex != -1) {
                    DataItem existingItem = (DataItem)referencedTable.Items[existingIndex];
                    existingRow = existingItem.StorageRow;
                    // A row found by key still counts as a different row if any of the relation's
                    // child columns disagree with the new row. In that case the new row is
                    // committed rather than merged.
                    if (StorageRelation != null) {
                        for (int i = 0; i < StorageRelation.ChildColumns.Length; i++) {
                            System.Data.DataColumn column = StorageRelation.ChildColumns[i];
                            if (!existingRow[column].Equals(referencedRow[column]))
                                existingIndex = -1;
                        }
                    }
                }
                // No match: adding must be allowed, otherwise DisabledOperationException is thrown
                // before anything is committed.
                if (existingIndex == -1) {
                    if (!AllowAddDelete)
                        throw new DisabledOperationException(referencedTable.DataTable, OperationEnum.AddNew);
                    referencedTable.CommitRow(referencedIndex);
                } else {
                    bool valuesCopied = false;
                    // Only values the new row holds as proposed and non-null are written into the
                    // existing row, inside one edit. valuesCopied records whether any were, for
                    // the change notice below.
                    if (referencedRow.HasVersion(System.Data.DataRowVersion.Proposed)) {
                        existingRow.BeginEdit();
                        for (int i = 0; i < referencedTable.Storage.Columns.Count; i++) {
                            if (!referencedRow.IsNull(referencedTable.Storage.Columns[i], System.Data.DataRowVersion.Proposed)) {
                                existingRow[i] = referencedRow[i];
                                valuesCopied = true;
                            }
                        }
                        existingRow.EndEdit();
                    }
                    try {
                        // The owner row's values are saved before Index is changed, so a failed
                        // EndEdit can restore the old pointer as well as the other columns.
                        object[] savedValues = ownerRow.ItemArray;
                        ownerRow[Index] = existingIndex;
                        bool editEnded = false;
                        bool editFailed = false;
                        // Only the last node in the chain ends the owner's pending edit, which
                        // makes the owner row with its new Index pass validation now. Earlier
                        // nodes leave the edit open.
                        if (NextNode() == null) {
                            try {
                                if (ownerRow.HasVersion(System.Data.DataRowVersion.Proposed)) {
                                    editEnded = true;
                                    ownerItem.StorageRow.EndEdit();
                                }
                            } catch (System.Exception) {
                                editFailed = true;
                                throw;
                            } finally {
                                // The edit is reopened whether EndEdit succeeded or threw, so the
                                // owner row stays in edit mode as it was on entry.
                                if (editEnded)
                                    ownerItem.StorageRow.BeginEdit();
                                if (editFailed) {
                                    for (int i = 0; i < savedValues.Length; i++)
                                        ownerRow[i] = savedValues[i];
                                }
                            }
                        }
                    } catch (System.Exception) {
                        // On the last node, any failure is reported as CannotMergeRow against the
                        // owner's user row. Earlier nodes rethrow the original exception.
                        if (NextNode() == null)
                            throw new InvalidDataOperationException(ErrorMessages.CannotMergeRow, OwnerRowset.DataTable, (DataField)null, ownerItem.UserRow);
                        throw;
                    }
                    // The now-duplicate referenced row is removed, and the items that moved down
                    // one place are renumbered from referencedIndex onwards.
                    referencedTable.RemoveAt(referencedIndex);
                    for (int i = referencedIndex; i < referencedTable.Items.Count; i++)
                        referencedTable.SetRowIndex(i, i - 1);
                    // Later nodes in the chain that point into the same referenced rowset have
                    // their stored index lowered by one. For example, with row 3 removed, a stored
                    // 5 becomes 4.
                    for (ParentRelationNode node = NextNode(); node != null; node = node.NextNode()) {
                        if (node.ChildRowset == ChildRowset)
                            ownerRow[node.Index] = (int)ownerRow[node.Index] - 1;
                    }
                    if (valuesCopied)
                        referencedTable.RaiseListChanged(System.ComponentModel.ListChangedType.ItemChanged, existingIndex, ChangeSource.Related, OwnerRowset, (DataItem)OwnerRowset.Items[rowIndex], null, this);
                }
                // Both branches end the deferred add-new state of the item that started here.
                referencedItem.EndAddNew();
            }
            // Children resolve against referencedRow even when no deferred add-new was handled at
            // this level.
            for (int i = 0; i < Children.Count; i++) {
                RelationNode childNode = (RelationNode)Children[i];
                childNode.ResolveChildRow(rowIndex, referencedRow);
            }
        }
        /// <summary>
        /// For an add-new only the last node in the chain counts as top level; other notifications
        /// follow the base rule.
        /// </summary>
        internal override bool IsTopLevelFor(Notification notification) {
            if (notification is AddNewAction) {
                return NextNode() == null;
            }
            return base.IsTopLevelFor(notification);
        }
        internal override ChangeRequest TranslateChange(ChangeRequest request) {
            // Only ItemChanged or ItemDeleted requests that carry an item, seen by the last node
            // in the chain, are translated here. Everything else goes to the base class.
            if (request.Item == null || (request.Type != System.ComponentModel.ListChangedType.ItemChanged && request.Type != System.ComponentModel.ListChangedType.ItemDeleted || NextNode() != null)) {
                return base.TranslateChange(request);
            }
            CompositeTableRowset compositeRowset = (CompositeTableRowset)OwnerRowset;
            CompositeTableView view = compositeRowset.View;
            ChildRelationInfo relationInfo = request.Field == null ? null : request.Field as ChildRelationInfo;
            ChildRelationInfo parentInfo = relationInfo == null ? null : relationInfo.SourceColumn as ChildRelationInfo;
            // A change that started in this view with a known item is sent back to that item. This
            // applies when it came through this relation, or through a field whose source column
            // is a ChildRelationInfo of the referenced rowset.
            if (view == request.OriginRowset && request.OriginItem != null) {
                if (request.Relation == this || parentInfo != null && parentInfo.SourceRowset == ChildRowset) {
                    return new ChangeRequest(view, request.OriginItem, ChangeSource.Related, request.Type, request.OriginRowset, request.OriginItem, request.Field, request.Relation);
                }
            }
            // Otherwise the change is mapped to the view row that refers to the changed referenced
            // row. When no row refers to it, null is returned and the change is not forwarded.
            int viewIndex = FindReferringRow(request.Item.RowIndex);
            if (viewIndex == -1) {
                return null;
            }
            return new ChangeRequest(view, (DataItem)view.Items[viewIndex], ChangeSource.Related, request.Type, request.OriginRowset, request.OriginItem, request.Field, request.Relation);
        }
        /// <summary>
        /// Looks up the referenced position stored in owner row rowIndex and passes it, with rowset
        /// and both flags unchanged, to the referenced table's RemoveChild.
        /// </summary>
        internal void ReloadParentRow(Rowset rowset, int rowIndex, bool first, bool second) {
            SimpleTable2 referencedTable = (SimpleTable2)ChildRowset;
            StorageRow ownerRow = OwnerRowset.GetDataRow(rowIndex);
            int referencedIndex = (int)ownerRow[Index];
            referencedTable.RemoveChild(rowset, referencedIndex, first, second);
        }
    }
    /// <summary>
    /// Relation node whose Index is a cache, recomputed from the parent node's row through
    /// StorageRelation. A timestamp column in each owner row records when the cache was last
    /// filled.
    /// </summary>
    internal class TimestampRelationNode : RelationNode {
        /// <summary>
        /// Ordinal of the owner-row column holding the timestamp of the last lookup. The value -2
        /// marks the cached Index as stale.
        /// </summary>
        private int timestampOrdinal;
        internal TimestampRelationNode(Rowset ownerRowset, Rowset referencedRowset, App.Data.SchemaObjects.TableView entity,
                    int rowNoOrdinal, int timestampOrdinal, System.Data.DataRelation referencedRelation, string refName) :
            base(ownerRowset, referencedRowset, entity, rowNoOrdinal, referencedRelation) {
            this.timestampOrdinal = timestampOrdinal;
            RelationName = refName;
        }
        /// <summary>
        /// A rowIndex of -1 refreshes every owner row; any other value refreshes just that row.
        /// </summary>
        internal override void RefreshCachedIndex(int rowIndex) {
            if (rowIndex == -1) {
                for (int i = 0; i < OwnerRowset.Items.Count; i++)
                    ComputeTimestamp(i);
                return;
            }
            ComputeTimestamp(rowIndex);
        }
        /// <summary>
        /// The cache is brought up to date first, so the base class reads a current Index.
        /// </summary>
        internal override int GetChildIndex(int rowIndex) {
            ComputeTimestamp(rowIndex);
            return base.GetChildIndex(rowIndex);
        }
        /// <summary>
        /// The row's timestamp is the larger of this child rowset's ChangeStamp and the parent
        /// node's timestamp for the same row. When the stored timestamp matches, the cached Index
        /// is kept; otherwise it is recomputed and the new timestamp stored.
        /// </summary>
        internal override long ComputeTimestamp(int rowIndex) {
            long timestamp = ChildRowset.ChangeStamp;
            long sourceTimestamp = ParentNode.ComputeTimestamp(rowIndex);
            if (sourceTimestamp > timestamp)
                timestamp = sourceTimestamp;
            long storedTimestamp = OwnerRowset.GetInt64Value(rowIndex, timestampOrdinal);
            // Cache hit: with child stamp 10 and parent 12 the timestamp is 12, and a stored 12
            // returns at once. A stored -2 always forces a new lookup.
            if (storedTimestamp != -2 && storedTimestamp == timestamp)
                return timestamp;
            StorageRow ownerRow = OwnerRowset.GetDataRow(rowIndex);
            int oldIndex = (int)ownerRow[Index];
            int newIndex = -1;
            // The parent node resolves its own row first, which can recurse further up the chain.
            // With no parent row the new Index stays -1.
            int sourceIndex = ParentNode.GetChildIndex(rowIndex);
            if (sourceIndex != -1) {
                DataItem sourceItem = (DataItem)ParentNode.ChildRowset.Items[sourceIndex];
                StorageRow sourceRow = sourceItem.StorageRow;
                System.Data.DataRow[] parentRows = sourceRow.GetParentRows(StorageRelation);
                StorageRow parentRow = null;
                // The first live parent row of the parent node's row wins, and its StorageIndex
                // becomes the new Index. Rows that are not live are passed over.
                for (int i = 0; i < parentRows.Length; i++) {
                    parentRow = (StorageRow)parentRows[i];
                    if (parentRow.IsLive)
                        break;
                    parentRow = null;
                }
                if (parentRow != null)
                    newIndex = parentRow.StorageIndex;
            }
            StorageRow targetRow = OwnerRowset.GetDataRow(rowIndex);
            targetRow[Index] = newIndex;
            targetRow[timestampOrdinal] = timestamp;
            // If the pointer moved while the owner row is being edited, the edit moves with it.
            // The old referenced row's edit ends and the new one's begins, each only when its
            // index lies within the storage row count.
            if (newIndex != oldIndex && targetRow.HasVersion(System.Data.DataRowVersion.Proposed)) {
                if (oldIndex >= 0 && oldIndex < ChildRowset.Storage.Rows.Count) {
                    DataItem oldItem = (DataItem)ChildRowset.Items[oldIndex];
                    oldItem.StorageRow.EndEdit();
                }
                if (newIndex >= 0 && newIndex < ChildRowset.Storage.Rows.Count) {
                    DataItem newItem = (DataItem)ChildRowset.Items[newIndex];
                    newItem.StorageRow.BeginEdit();
                }
            }
            return timestamp;
        }
        /// <summary>
        /// With an item, only that row is marked stale and true is returned. With null, every owner
        /// row is marked stale and the result says whether there were any.
        /// </summary>
        internal override bool ResetKeys(DataItem item) {
            if (item != null) {
                item.StorageRow[Index] = -1;
                item.StorageRow[timestampOrdinal] = -2L;
                return true;
            }
            foreach (DataItem ownerItem in OwnerRowset.Items) {
                ownerItem.StorageRow[Index] = -1;
                ownerItem.StorageRow[timestampOrdinal] = -2L;
            }
            return OwnerRowset.Items.Count != 0;
        }
        internal override void ResetRowKeys(StorageRow row) {
            row[Index] = -1;
            row[timestampOrdinal] = -2L;
        }
        /// <summary>
        /// A new row looks its referenced row up at first read.
        /// </summary>
        internal override void AttachRow(StorageRow row) {
            ResetRowKeys(row);
        }
        /// <summary>
        /// Copies nothing itself; it only hands the referenced row down to child nodes, and does
        /// nothing when there is no referenced item.
        /// </summary>
        internal override void PropagateValues(int rowIndex, StorageRow childRow) {
            DataItem referencedItem = GetReferencedItem(rowIndex);
            if (referencedItem == null)
                return;
            for (int i = 0; i < Children.Count; i++) {
                RelationNode childNode = (RelationNode)Children[i];
                childNode.PropagateValues(rowIndex, referencedItem.StorageRow);
            }
        }
        /// <summary>
        /// Child nodes are resolved even without a referenced item; they then receive a null child
        /// row.
        /// </summary>
        internal override void ResolveChildRow(int rowIndex, StorageRow childRow) {
            DataItem referencedItem = GetReferencedItem(rowIndex);
            for (int i = 0; i < Children.Count; i++) {
                RelationNode childNode = (RelationNode)Children[i];
                childNode.ResolveChildRow(rowIndex, referencedItem == null ? null : referencedItem.StorageRow);
            }
        }
        /// <summary>
        /// Parent and child notifications are never treated as top level at this node.
        /// </summary>
        internal override bool IsTopLevelFor(Notification notification) {
            if (notification is ParentNotification || notification is ChildNotification) {
                return false;
            }
            return base.IsTopLevelFor(notification);
        }
        /// <summary>
        /// Rejects every row for every relation.
        /// </summary>
        internal override bool CanAcceptRow(DataItem item, ChildRelation relation, int index) {
            return false;
        }
        internal int TimestampOrdinal {
            get { return timestampOrdinal; }
        }
    }
    /// <summary>
    /// Walks the collection by position through its indexer, so a view with a data cache fetches
    /// rows as they are reached.
    /// </summary>
    internal class RowCollectionEnumerator : System.Collections.IEnumerator {
        private C1DataRowCollection collection;
        private int index;
        internal RowCollectionEnumerator(C1DataRowCollection collection) {
            this.collection = collection;
            index = -1;
        }
        public bool MoveNext() {
            // Count is re-read on each step, so rows that become known during enumeration are also
            // visited.
            return ++index < collection.Count;
        }
        public void Reset() {
            index = -1;
        }
        public object Current {
            get { return collection[index]; }
        }
    }
    /// <summary>
    /// Read-only view of a rowset's rows as user rows. When a DiagramBinding is present, Count,
    /// IndexOf and the indexer use positions among all rows instead of positions in Items.
    /// </summary>
    public class C1DataRowCollection : System.Collections.ICollection {
        private Rowset rowset;
        internal C1DataRowCollection(Rowset rowset) {
            this.rowset = rowset;
        }
        /// <summary>In a view with a data cache, the rows known so far, those before its window included.</summary>
        public int Count {
            get { return rowset.DiagramBinding == null ? rowset.Items.Count : rowset.DiagramBinding.Count; }
        }
        bool System.Collections.ICollection.IsSynchronized {
            get { return false; }
        }
        object System.Collections.ICollection.SyncRoot {
            get { return this; }
        }
        /// <summary>
        /// Writes rows in enumeration order starting at index; the array must have room for Count
        /// elements from there.
        /// </summary>
        void System.Collections.ICollection.CopyTo(System.Array array, int index) {
            System.Collections.IEnumerator enumerator = ((System.Collections.IEnumerable)this).GetEnumerator();
            while (enumerator.MoveNext()) {
                array.SetValue(enumerator.Current, index++);
            }
        }
        public void CopyTo(C1DataRow[] array, int index) {
            System.Collections.IEnumerator enumerator = ((System.Collections.IEnumerable)this).GetEnumerator();
            while (enumerator.MoveNext()) {
                array.SetValue(enumerator.Current, index++);
            }
        }
        /// <summary>
        /// The search covers Items only. With a binding, the window Offset is added, so a match at
        /// 3 with Offset 100 returns 103. A miss stays -1.
        /// </summary>
        public int IndexOf(C1DataRow row) {
            int index = rowset.Items.IndexOf(row.ItemHandle);
            return index == -1 || rowset.DiagramBinding == null ? index : index + rowset.DiagramBinding.Offset;
        }
        public bool Contains(C1DataRow row) {
            return IndexOf(row) >= 0;
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
            return new RowCollectionEnumerator(this);
        }
        /// <summary>
        /// Wraps a single key in a one-element array for a lookup on a one-column key.
        /// </summary>
        public C1DataRow Find(object key) {
            object[] keys = new object[1];
            keys[0] = key;
            return Find(keys);
        }
        /// <summary>
        /// FindRowIndex gives a position in Items, which is read directly without going through the
        /// DiagramBinding. A miss returns null.
        /// </summary>
        public C1DataRow Find(object[] keys) {
            int index = rowset.FindRowIndex(keys);
            if (index == -1)
                return null;
            return ((DataItem)rowset.Items[index]).UserRow;
        }
        /// <summary>In a view with a data cache, the row at the index in the order of all its rows, fetched when not at hand.</summary>
        public C1DataRow this[int index] {
            get {
                return (rowset.DiagramBinding == null ? (DataItem)rowset.Items[index] : rowset.DiagramBinding.GetItem(index)).UserRow;
            }
        }
    }
}
