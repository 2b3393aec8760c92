/*
 * Takes a snapshot of a DataCache and later merges it back into the live session. The constructor
 * copies the internal and exposed DataSets, keeping rows only for the tables it needs and schema
 * alone for the rest, and records one key per row of a freshly generated rowset. GetSortedKey,
 * GetVisibleKey, FindKeyIndex and GetPositionOf answer lookups against that key list. Reconcile
 * writes the copied exposed rows into the session's tables, then rebuilds the cache's main rowset,
 * mapping each reference through a per-table list of target row indices. ReleaseDataSets disposes
 * the two private DataSets once the snapshot is no longer used.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Data.Common;

namespace App.Data
{
    using App.Data.InternalImpl;
    using App.Data.SchemaObjects;

	/// <summary>
	/// Holds one snapshot of a cache. Its keys and copied DataSets are fixed at construction and
	/// only read or merged afterwards.
	/// </summary>
	internal class CacheSynchronizer
	{
        #region private

        /// <summary>
        /// 一時行集合クラス。
        /// </summary>
        private class MatchedRow
        {
            /// <summary>
            /// A row that already exists in a session table, at the same index as in that table's
            /// Items.
            /// </summary>
            internal SimpleTableRow tableRow;
            /// <summary>
            /// Set once the row is claimed by a fetched row or referenced by another bound rowset,
            /// so the reuse pass in Reconcile will not overwrite it.
            /// </summary>
            internal bool Matched;
            public MatchedRow()
            {
            }
        }

        /// <summary>
        /// データセット行と格納先の位置。
        /// </summary>
        private class RowPosition
        {
            /// <summary>
            /// A row copied from the snapshot's exposed table, in the same order as that table's
            /// Rows.
            /// </summary>
            internal DataRow dataRow;
            /// <summary>
            /// -1 means not yet placed and -2 means the pattern view matched the row; zero or more
            /// is the row's index in the session table. The second pass of Reconcile treats any
            /// negative value as unplaced.
            /// </summary>
            internal int targetIndex = -1;
            public RowPosition()
            {
            }
        }
        #endregion

        #region private fields

        /// <summary>
        /// The cache being snapshotted; m_table is its main rowset.
        /// </summary>
        private DataCache m_cache;
        private Rowset m_table;
        /// <summary>
        /// Created only when the cache has a rowset sort order; it then holds, per fetched row, a
        /// key built from the row values against m_table.
        /// </summary>
        private ArrayList m_subRows;
        private bool m_cacheBOF;
        private bool m_cacheEOF;
        /// <summary>
        /// Copied from the cache's m_cachingPolicy and returned by Position.
        /// </summary>
        private int m_maxSize;

        /// <summary>
        /// Both DataSets are created and owned here and are disposed only by ReleaseDataSets.
        /// </summary>
        private DataSet m_exposedDataSet = new DataSet();
        private DataSet m_internalDataSet = new DataSet();
        /// <summary>
        /// One KeyValue per fetched row, in rowset order. ArrayList.BinarySearch in FindKeyIndex
        /// gives meaningful results only if these are ascending by CompareTo.
        /// </summary>
        private ArrayList m_keys = new ArrayList();

        #endregion

        internal CacheSynchronizer(DataCache cache, DiagramSession diagramSession, DataSet exposedDataSet, DataSet internalDataSet, bool bof, bool eof)
        {
            this.m_cache = cache;
            this.m_table = this.m_cache.m_table;
            // bof and eof are stored unchanged and reported back through AtStart and AtEnd.
            this.m_cacheBOF = bof;
            this.m_cacheEOF = eof;
            // DataSet.Locale governs string comparison in the tables, so the copies compare and
            // sort the way their sources do.
            this.m_exposedDataSet.Locale = exposedDataSet.Locale;
            this.m_internalDataSet.Locale = internalDataSet.Locale;
            foreach (DataTable srcTable in internalDataSet.Tables)
            {
                // Every internal table is copied, but only the one named like m_table keeps its
                // rows; the others are schema-only clones.
                this.copyTable(internalDataSet, this.m_internalDataSet, srcTable.TableName, srcTable.TableName == this.m_table.TableName);
            }

            ArrayList diagrams = new ArrayList();
            {
                // Distinct names of the child tables reached by m_table's required relations; only
                // those exposed tables are copied with data.
                StringCollection storageDiagramRequired = new StringCollection();
                this.m_table.CollectRequired(diagrams, false);
                foreach (ChildRelation fkey in diagrams)
                {
                    if (!storageDiagramRequired.Contains(fkey.ChildRowset.TableName))
                    {
                        storageDiagramRequired.Add(fkey.ChildRowset.TableName);
                    }
                }
                foreach (DataTable srcTable in exposedDataSet.Tables)
                {
                    this.copyTable(exposedDataSet, this.m_exposedDataSet, srcTable.TableName, storageDiagramRequired.Contains(srcTable.TableName));
                }
            }

            // A fresh rowset for the cache's rowset table is generated from the session. Its rows
            // define the key list.
            Rowset rowset = diagramSession.GetDataGenerator(this.m_cache.m_rowsetTable);

            if (this.m_cache.m_rowsetSortOrder != null)
            {
                this.m_subRows = new ArrayList();
            }

            FieldDefinition[] rowsetKeyColumns = this.m_cache.getValueColumns(rowset);
            KeyValue subRowKey = null;

            foreach (DataItem rowsetItem in rowset.Items)
            {
                // The key is built from the value columns the cache picks for this rowset and is
                // ordered by the cache's sort order.
                KeyValue key = new KeyValue(rowsetItem, rowsetKeyColumns);
                key.sort(this.m_cache.m_rowsetSortOrder);
                this.m_keys.Add(key);
                if (this.m_cache.m_rowsetSortOrder != null)
                {
                    // Sub-row keys are built from the row's values against m_table rather than
                    // against the generated rowset.
                    KeyValue subRowKey2 = new KeyValue(rowset.GetValues(rowsetItem.RowIndex), this.m_table);
                    this.m_subRows.Add(subRowKey2);
                    if (subRowKey != null)
                    {
                        // Compares each key with the previous row's key, so two adjacent equal
                        // keys throw. For keys A, B, B the third row compares B with B and throws
                        // SchemaException. The check runs only when a sort order is set.
                        if (key.CompareTo(subRowKey) == 0)
                        {
                            throw new SchemaException(ErrorMessages.TableView, this.m_cache.m_rowsetTable.Name, typeof(TableView));
                        }
                    }
                }
                // Despite its name, subRowKey carries the previous row's sort key into the next
                // iteration.
                subRowKey = key;
            }
            // The cache's modification stamp is refreshed only after all keys are recorded.
            this.m_cache.refreshModStamp();

            this.m_maxSize = m_cache.m_cachingPolicy;
        }

        /// <summary>
        /// 関連付けられているリソースをすべて解放する。
        /// </summary>
        internal void ReleaseDataSets()
        {
            this.m_exposedDataSet.Dispose();
            this.m_internalDataSet.Dispose();
        }

        /// <summary>
        /// 指定した位置のキーを取得する。
        /// </summary>
        /// <param name="index">キーを取得する位置。</param>
        /// <returns>指定された位置のキー。</returns>
        internal KeyValue GetSortedKey(int index)
        {
            // An index past the end clamps to the last key, and an empty list gives null. With 5
            // keys, index 9 recurses with 4 and returns m_keys[4]. A negative index reaches the
            // ArrayList indexer, which throws ArgumentOutOfRangeException.
            if (index >= this.m_keys.Count)
            {
                return this.m_keys.Count == 0 ? null : this.GetSortedKey(this.m_keys.Count - 1);
            }
            return (KeyValue)this.m_keys[index];
        }

        /// <summary>
        /// 指定した位置のキーを取得する(子テーブル)。
        /// </summary>
        /// <param name="index">キーを取得する位置。</param>
        /// <returns>指定された位置のキー。</returns>
        internal KeyValue GetVisibleKey(int index)
        {
            // Without a sort order no sub-row keys exist, so the sorted keys serve as visible
            // keys.
            if (null == this.m_cache.m_rowsetSortOrder)
            {
                return GetSortedKey(index);
            }

            if (index >= this.m_subRows.Count)
            {
                // Past the end, the clamped key is taken from m_keys at the last sub-row position,
                // not from m_subRows.
                return this.m_subRows.Count == 0 ? null : this.GetSortedKey(this.m_subRows.Count - 1);
            }
            return (KeyValue)this.m_subRows[index];
        }

        /// <summary>
        /// 指定したキーのセット内のインデックスを二分探索で取得する。
        /// </summary>
        /// <param name="key">インデックスを取得するためのキー。</param>
        /// <returns>見つかった場合はインデックス、見つからない場合は挿入位置のビット反転値。</returns>
        internal int FindKeyIndex(KeyValue key)
        {
            // A key that is not found yields the bitwise complement of its insertion point, which
            // GetPositionOf turns back with ~.
            return this.m_keys.BinarySearch(key);
        }

        /// <summary>
        /// 指定したキーのセット中央からの距離を取得する。
        /// </summary>
        /// <param name="key">インデックスを取得するためのキー。</param>
        /// <param name="exact">trueを指定すると、指定したキーと同じ値を持つデータのみを対象とする。falseを指定すると、最も近いデータを対象とする。</param>
        /// <returns>セット中央からの距離。該当するデータが無い場合は-1。</returns>
        internal int GetPositionOf(KeyValue key, ref bool exact)
        {
            // exact is both input and output. On entry it asks for an exact match only, and on
            // return it tells whether one was found.
            bool y = exact;
            int index = this.FindKeyIndex(key);
            if (index < 0)
            {
                exact = false;
                if (y)
                {
                    return -1;
                }
                else
                {
                    // The insertion point locates the nearest key. One at 0 or at Count lies
                    // outside the recorded range and is reported as -1.
                    index = ~index;
                    if (index <= 0 || index >= this.m_keys.Count)
                    {
                        return -1;
                    }
                }
            }
            else
            {
                exact = true;
            }
            // Distance from the middle of the key list, as an absolute value. With 10 keys, index
            // 3 gives 5-3=2 and index 7 gives 5-7=-2, also returned as 2.
            int x = this.KeyCount / 2 - index;
            return x < 0 ? -x : x;
        }

        /// <summary>
        /// 一時集合を矛盾が無い状態にする。
        /// </summary>
        /// <param name="refreshAll">行集合の全行と再同期するのであれば<c>true</c>。</param>
        internal void Reconcile(bool refreshAll, KeyValue refreshAfterKey)
        {
            #region Undo.

            bool isDirty = this.m_cache.m_updateMode != UpdateMode.None;
            // With an update mode active, each added or modified row starts a walk that raises the
            // edit depth of the child rows below it. The reuse pass further down skips any row
            // whose EditDepth is above zero.
            if (isDirty)
            {
                foreach (DataItem rowsetRow in this.m_table.Items)
                {
                    DataRowStateEnum rowsetRowState = rowsetRow.EditState;
                    if (rowsetRowState == DataRowStateEnum.Added || rowsetRowState == DataRowStateEnum.Modified)
                    {
                        this.undoDirtyRow(rowsetRow, false);
                    }
                }
            }

            #endregion

            #region Prepare lookups.

            // Maps each table name to its list of RowPosition entries. The diagram refresh turns a
            // related row's RowIndex into its placed index through it, which relies on that
            // RowIndex matching the row's position in the copied table.
            ListDictionary lookups = new ListDictionary();

            #endregion

            #region Refresh rowsets.

            ArrayList orderedTables = new ArrayList();
            bool allTablesBuilt = true;
            // Repeatedly adds every table whose child-relation tables are all already ordered,
            // until a full pass adds nothing. If A is the parent of B, pass one adds B, pass two
            // adds A, and pass three stops. Tables that sit in a cycle are never added.
            do
            {
                allTablesBuilt = false;
                foreach (DataTable dataTable in this.m_cache.m_diagramSession.ExposedDataSet.Tables)
                {
                    if (orderedTables.Contains(dataTable) == false)
                    {
                        bool hasUnbuiltChild = false;
                        if (dataTable.ChildRelations != null)
                        {
                            foreach (DataRelation relationship in dataTable.ChildRelations)
                            {
                                if (orderedTables.Contains(relationship.ChildTable) == false)
                                {
                                    hasUnbuiltChild = true;
                                    break;
                                }
                            }
                        }
                        if (hasUnbuiltChild == false)
                        {
                            orderedTables.Add(dataTable);
                            allTablesBuilt = true;
                        }
                    }
                }
            }
            while (allTablesBuilt);
            // i below indexes the session's table collection. A table counts as sticky only when i
            // does not exceed this value and an update mode is active.
            int lastStoredTable = orderedTables.Count - 1;
            for (int i = 0; i < this.m_cache.m_diagramSession.ExposedDataSet.Tables.Count; i++)
            {
                StorageDataTable srcTable = (StorageDataTable)this.m_cache.m_diagramSession.ExposedDataSet.Tables[i];
                DataTable dstTable = this.m_exposedDataSet.Tables[srcTable.TableName];
                // Schema-only clones have no rows, so only tables copied with data are merged and
                // get a lookups entry.
                if (dstTable.Rows.Count == 0)
                {
                    continue;
                }
                bool isRowSticky = i <= lastStoredTable && this.m_cache.m_updateMode != UpdateMode.None;
                SimpleTable2 table = srcTable.Rowset as SimpleTable2;
                // m_pattern is indexed by table name. DataView.Find searches the view's sort
                // columns with the values from GetPatternValues.
                DataView pattern = this.m_cache.m_pattern == null ? null : (DataView)this.m_cache.m_pattern[table.TableName];
                ArrayList rowArray = null;

                if (isRowSticky)
                {
                    // One MatchedRow per existing row, so rowArray shares indices with
                    // table.Items.
                    rowArray = new ArrayList();
                    for (int j = 0; j < table.Items.Count; j++)
                    {
                        MatchedRow rowItem = new MatchedRow();
                        rowArray.Add(rowItem);
                        rowItem.tableRow = table.Items[j] as SimpleTableRow;
                    }

                    // Rows of this table that another bound rowset still reaches through its first
                    // relation to this table are marked as matched, so they are never reused for
                    // other data.
                    foreach (Rowset diagram in this.m_cache.m_diagramSession.RowsetSession.Rowsets)
                    {
                        if (diagram != this.m_table)
                        {
                            if (diagram.DiagramBinding != null)
                            {
                                ArrayList fkeys = new ArrayList();
                                diagram.CollectRequired(fkeys, true);
                                ChildRelation matchedFKey = null;
                                foreach (ChildRelation key in fkeys)
                                {
                                    if (key.ChildRowset == table)
                                    {
                                        matchedFKey = key;
                                        break;
                                    }
                                }
                                if (matchedFKey != null)
                                {
                                    foreach (DataItem item in diagram.Items)
                                    {
                                        DataItem rowsetItem = item.FindRelatedItem(matchedFKey);
                                        if (rowsetItem != null)
                                        {
                                            MatchedRow matchedRow = (MatchedRow)rowArray[rowsetItem.RowIndex];
                                            matchedRow.Matched = true;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                ArrayList storedTableRows = new ArrayList();
                lookups.Add(dstTable.TableName, storedTableRows);

                // First pass: each copied row is located in the session table by its pattern
                // values. A found row records its index and, outside a full refresh, takes the
                // fetched values. Pending changes on it are accepted so they no longer count as
                // changes.
                foreach (DataRow rowFrom in dstTable.Rows)
                {
                    RowPosition item = new RowPosition();
                    storedTableRows.Add(item);
                    item.dataRow = rowFrom;

                    object[] fromRowKeyValues = GetPatternValues(table, rowFrom);
                    if (pattern != null && pattern.Find(fromRowKeyValues) >= 0)
                    {
                        item.targetIndex = -2;
                        continue;
                    }

                    int toRow = table.FindRowIndex(fromRowKeyValues);

                    if (toRow != -1)
                    {
                        item.targetIndex = toRow;
                        if (refreshAll == false)
                        {
                            SimpleTableRow toRowObject = table.Items[toRow] as SimpleTableRow;
                            if (isRowSticky)
                            {
                                MatchedRow rowItem = (MatchedRow)rowArray[toRow];
                                rowItem.Matched = true;
                            }
                            if (toRowObject.HasChanges)
                            {
                                toRowObject.StorageRow.ItemArray = rowFrom.ItemArray;
                                toRowObject.StorageRow.AcceptChanges();
                            }
                        }
                    }
                }

                // Second pass: every row still unplaced either reuses an existing row or is
                // appended. lastStoredRow keeps the scan moving forward, so reused slots keep the
                // order of the copied rows.
                int lastStoredRow = -1;
                foreach (RowPosition position in storedTableRows)
                {
                    if (position.targetIndex < 0)
                    {
                        DataRow rowFrom = position.dataRow;
                        bool filterMatch = false;
                        if (isRowSticky)
                        {
                            for (int k = lastStoredRow + 1; k < rowArray.Count; k++)
                            {
                                MatchedRow matchedRow = (MatchedRow)rowArray[k];
                                if (!matchedRow.Matched)
                                {
                                    SimpleTableRow toRowObject = matchedRow.tableRow;
                                    // A slot is reused only if it is unmatched, not being edited
                                    // and unchanged, and only if no storage child relation still
                                    // holds child rows for it.
                                    if (toRowObject.EditDepth <= 0 && !toRowObject.HasChanges)
                                    {
                                        bool isAnotherSimpleTableRowPresent = false;

                                        foreach (DataRelation childRelation in table.Storage.ChildRelations)
                                        {
                                            DataRow[] childRows = toRowObject.StorageRow.GetChildRows(childRelation);
                                            if (childRows != null && childRows.Length > 0)
                                            {
                                                isAnotherSimpleTableRowPresent = true;
                                                break;
                                            }
                                        }

                                        if (!isAnotherSimpleTableRowPresent)
                                        {
                                            toRowObject.StorageRow.ItemArray = rowFrom.ItemArray;
                                            toRowObject.StorageRow.AcceptChanges();
                                            matchedRow.Matched = true;
                                            lastStoredRow = k;
                                            position.targetIndex = k;
                                            filterMatch = true;
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                        if (!filterMatch)
                        {
                            if (isRowSticky)
                            {
                                // Once a row has to be appended, lastStoredRow moves past the end
                                // and later rows skip the scan. Example: with 4 slots and slots 0
                                // and 2 matched, rows take slots 1 and 3, and the next one is
                                // appended.
                                lastStoredRow = rowArray.Count;
                            }
                            position.targetIndex = table.AddRow(rowFrom.ItemArray).RowIndex;
                        }
                    }
                }
            }

            #endregion

            #region Refresh diagram.

            {
                // Outside a full refresh, added rows are saved before Clear so they can be
                // inserted again afterwards. DataTable.GetChanges returns null when there are
                // none.
                DataTable oldChanges = refreshAll ? null : this.m_table.Storage.GetChanges(DataRowState.Added);
                Rowset rowset = this.m_cache.m_internalSession.GetDataGenerator(this.m_cache.m_rowsetTable);
                if (false == refreshAll)
                {
                    this.m_table.Clear();
                }
                ArrayList foreignKeyArray = new ArrayList();
                this.m_table.CollectRequired(foreignKeyArray, true);
                // The same links of the fetched rowset, in the same order, lead its rows to theirs.
                ArrayList rowsetKeyArray = new ArrayList();
                rowset.CollectRequired(rowsetKeyArray, true);
                // Reused for each fetched row; entry i holds the placed row index found through
                // relation i.
                int[] foreignRows = new int[foreignKeyArray.Count];
                FieldDefinition[] rowSortOrder = this.m_cache.getValueColumns(rowset);
                foreach (DataItem rowsetRow in rowset.Items)
                {
                    // When refreshAfterKey is given, only rows whose key sorts after it are added.
                    // Rows equal to it or before it are skipped.
                    if (refreshAfterKey != null)
                    {
                        KeyValue key = new KeyValue(rowsetRow, rowSortOrder);
                        key.sort(this.m_cache.m_rowsetSortOrder);
                        if (key.CompareTo(refreshAfterKey) <= 0)
                        {
                            continue;
                        }
                    }

                    // A row is accepted only if every relation resolves to a placed row at index 0
                    // or above. A missing related row, or a child rowset that is not a
                    // SimpleTable2, rejects it.
                    bool accept = true;
                    for (int i = 0; i < foreignKeyArray.Count; i++)
                    {
                        int storedRow = -1;
                        ChildRelation foreignKey = (ChildRelation)foreignKeyArray[i];
                        if (foreignKey.ChildRowset is SimpleTable2)
                        {
                            string foreignTableName = foreignKey.ChildRowset.TableName;
                            DataItem foreignRowsetRow = rowsetRow.FindRelatedItem((ChildRelation)rowsetKeyArray[i]);
                            if (foreignRowsetRow != null)
                            {
                                int foreignRowsetRowIndex = foreignRowsetRow.RowIndex;
                                ArrayList foreignTableRows = (ArrayList)lookups[foreignTableName];
                                RowPosition item = (RowPosition)foreignTableRows[foreignRowsetRowIndex];
                                storedRow = item.targetIndex;
                            }
                        }
                        if (storedRow < 0)
                        {
                            accept = false;
                            break;
                        }
                        foreignRows[i] = storedRow;
                    }
                    if (accept)
                    {
                        // The row is accepted only after its references are set to the rows of
                        // this session's tables, so it does not count as a pending change.
                        DataItem diagramRow = this.m_table.AddRow(rowsetRow.StorageRow.ItemArray);
                        for (int i = 0; i < foreignKeyArray.Count; i++)
                        {
                            ChildRelation foreignKey = (ChildRelation)foreignKeyArray[i];
                            // Only relations owned by m_table have a column in its storage row,
                            // and that column receives the placed index.
                            if (((RowsetReference)foreignKey).OwnerRowset == this.m_table)
                                diagramRow.StorageRow[((RowsetReference)foreignKey).Index] = foreignRows[i];
                        }
                        diagramRow.StorageRow.AcceptChanges();
                    }
                }
                if (false == refreshAll)
                {
                    // The saved added rows are inserted after the fetched rows have been added.
                    if (oldChanges != null)
                    {
                        foreach (DataRow row in oldChanges.Rows)
                        {
                            this.m_table.InsertRow(row.ItemArray, false);
                        }
                    }
                    this.m_table.HasChanges();
                }
            }

            #endregion
        }

        /// <summary>
        /// 指定した行とその子行をたどり、格納行集合に属する子行の編集深度を上げる。
        /// </summary>
        /// <param name="row"></param>
        private void undoDirtyRow(DataItem row, bool deep)
        {
            // The first call passes deep=false, so the starting row itself is left alone. Only
            // descendants whose rowset is its own storage rowset have their edit depth raised.
            if (deep && row.Rowset.StorageRowset == row.Rowset)
            {
                row.IncrementEditDepth();
            }
            DataItem childRow;
            foreach (ChildRelation fkey in row.Rowset.ChildLinks)
            {
                // The walk goes depth-first through every child link, following the one related
                // row found for this row's index.
                childRow = fkey.FindSlaveItem(row.RowIndex);
                if (childRow != null)
                {
                    undoDirtyRow(childRow, true);
                }
            }
        }

        private static object[] GetPatternValues(SimpleTable2 diagram, DataRow row)
        {
            // The table's ColumnArray fields, in order, give the values used both for the
            // pattern-view lookup and for FindRowIndex. An empty or null array throws
            // SchemaException.
            FieldDefinition[] valuesIndex = diagram.ColumnArray;
            if (valuesIndex == null || valuesIndex.Length == 0)
            {
                throw new SchemaException(ErrorMessages.TableViewHasNoPatternSyntax, diagram.Entity.Name, diagram.Entity.GetType());
            }

            object[] values = new object[valuesIndex.Length];
            for (int i = 0; i < valuesIndex.Length; i++)
            {
                ColumnField dataItemValue = valuesIndex[i] as ColumnField;
                // Each value is read from the copied row at that field's ordinal.
                values[i] = row[dataItemValue.m_ordinal];
            }
            return values;
        }

        private DataTable copyTable(DataSet sourceSet, DataSet targetSet, string name, bool selected)
        {
            DataTable table = sourceSet.Tables[name];
            // DataTable.Copy keeps schema and rows, while Clone keeps only the schema. The cast
            // requires the result to be a StorageDataTable.
            StorageDataTable ownerTable = (StorageDataTable)(selected ? table.Copy() : table.Clone());
            targetSet.Tables.Add(ownerTable);
            return ownerTable;
        }

        internal DataSet ExposedSet
        {
            // Returns the snapshot copy, not the session's own exposed DataSet.
            get { return this.m_exposedDataSet; }
        }

        internal DataSet InternalSet
        {
            get { return this.m_internalDataSet; }
        }

        internal int KeyCount
        {
            // Number of fetched rows recorded at construction.
            get { return this.m_keys.Count; }
        }

        internal bool AtStart
        {
            get
            {
                // The bof flag passed to the constructor.
                return this.m_cacheBOF;
            }
        }

        internal bool AtEnd
        {
            get
            {
                // The eof flag passed to the constructor.
                return this.m_cacheEOF;
            }
        }

        internal int Position
        {
            // Returns the caching-policy value stored at construction.
            get { return this.m_maxSize; }
        }
    }
}
