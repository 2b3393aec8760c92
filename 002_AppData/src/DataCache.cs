using System;
using System.Collections;
using System.ComponentModel;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// The cache of a rowset's rows in a virtual access mode: the pages fetched, kept in step
	/// with the rowset by CacheSynchronizer.
	/// </summary>
	/// <remarks>
	/// The rowset holds a window of the view's rows in the order of m_rowsetSortOrder, and the
	/// row at position Offset of that order is its first item. A row read at or near the end of
	/// the window brings the next page of SegmentRowLimit rows: VirtualUnlimited adds it to the
	/// window; VirtualAutomatic does so while the window stays within VirtualSegmentCount pages,
	/// and else starts the window anew at the row read. A row before the window brings the page
	/// before it, which becomes the window. Pages are fetched into a session of their own
	/// (m_internalSession) and reconciled into the rowset and its tables.
	/// </remarks>
	internal class DataCache
	{
		internal DiagramSession m_diagramSession;
		/// <summary>The session the cache's own rows are fetched into.</summary>
		internal DiagramSession m_internalSession;
		internal Rowset m_table;
		/// <summary>The table view whose rows are cached.</summary>
		internal TableView m_rowsetTable;
		/// <summary>The sort of the cached rows, or null when they keep the fetch order.</summary>
		internal string m_rowsetSortOrder;
		/// <summary>The most rows the cache keeps; 0 for no limit.</summary>
		internal int m_cachingPolicy;
		internal UpdateMode m_updateMode = UpdateMode.None;
		/// <summary>Per storage table name, the view that orders its rows; null when none.</summary>
		internal Hashtable m_pattern;

		private SchemaLoader m_internalLoader;
		private FilterConditions m_filter;
		private int m_offset;
		private bool m_atEnd = true;
		private long m_modStamp;

		internal DataCache(DiagramSession session, Rowset table)
		{
			m_diagramSession = session;
			m_table = table;
			m_rowsetTable = table.Entity as TableView;
			if (m_rowsetTable.DataAccessMode == DataAccessModeEnum.VirtualAutomatic)
				m_cachingPolicy = Math.Max(1, m_rowsetTable.VirtualSegmentCount) * m_rowsetTable.SegmentRowLimit;
		}

		/// <summary>The columns whose values identify a row of the rowset: those of the sort, in its order.</summary>
		internal FieldDefinition[] getValueColumns(Rowset rowset)
		{
			if (m_rowsetSortOrder == null)
				return rowset.ColumnArray;
			string[] parts = m_rowsetSortOrder.Split(',');
			FieldDefinition[] columns = new FieldDefinition[parts.Length];
			for (int i = 0; i < parts.Length; i++)
				columns[i] = rowset.Columns.GetColumn(parts[i].Trim().Split(' ')[0]);
			return columns;
		}

		/// <summary>Takes the rowset's change stamp as the one its cached rows were read at.</summary>
		internal void refreshModStamp()
		{
			m_modStamp = m_table.ChangeStamp;
		}

		/// <summary>Drops the cached rows.</summary>
		internal void Clear()
		{
			m_filter = null;
			m_offset = 0;
			m_atEnd = true;
		}

		/// <summary>Stores the rows just fetched with the filter, in the given sort.</summary>
		internal void CachedDataTable(FilterConditions filter, VirtualFetchInfo virtualFetchInfo, string sort)
		{
			m_filter = filter;
			m_rowsetSortOrder = sort;
			m_offset = 0;
			m_atEnd = virtualFetchInfo.AtEnd;
			refreshModStamp();
		}

		/// <summary>The position in the order of the view's rows of the rowset's first item.</summary>
		internal int Offset
		{
			get { return m_offset; }
		}

		/// <summary>The rows of the view known so far: those before the window and in it.</summary>
		internal int Count
		{
			get { return m_offset + m_table.Items.Count; }
		}

		/// <summary>The item at the position in the order of the view's rows, fetched when not in the window.</summary>
		internal DataItem GetItem(int position)
		{
			int segment = m_rowsetTable.SegmentRowLimit;
			int zone = Math.Max(1, segment * m_rowsetTable.VirtualSyncThreshold / 100);
			while (!m_atEnd && position >= Count - zone && position >= m_offset)
			{
				// A new window starts at the row read, or after the window when that lies beyond.
				int index = Math.Min(position - m_offset, m_table.Items.Count) - 1;
				if (m_cachingPolicy == 0 || m_table.Items.Count + segment <= m_cachingPolicy || index < 0)
					Fetch(m_table.Items.Count - 1, false, true);
				else
				{
					Fetch(index, false, false);
					m_offset += index + 1;
				}
			}
			while (position < m_offset)
			{
				int before = m_offset;
				CacheSynchronizer page = Fetch(0, true, false);
				m_offset = page.AtStart ? 0 : Math.Max(0, before - page.KeyCount);
			}
			return (DataItem)m_table.Items[position - m_offset];
		}

		/// <summary>
		/// Fetches the page after (or before) the window's item at the index and reconciles it
		/// into the rowset: added to the window, or in its place.
		/// </summary>
		private CacheSynchronizer Fetch(int index, bool backward, bool add)
		{
			if (m_internalSession == null)
			{
				m_internalSession = new DiagramSession(m_diagramSession.DataSet, m_diagramSession.OwnerDiagram);
				m_internalLoader = new SchemaLoader(m_internalSession);
				m_internalLoader.Load();
				m_internalSession.RowsetSession.SetRowsetsMode(true);
				// The session holds one view's page without the rows it refers to, as a fill holds them before its check.
				m_internalSession.RowsetSession.EnforceConstraints = false;
			}
			m_internalSession.RowsetSession.ClearAll();
			VirtualFetchInfo info = new VirtualFetchInfo(m_rowsetTable.Name, m_rowsetSortOrder);
			info.Backward = backward;
			KeyValue after = null;
			if (index >= 0)
			{
				DataItem item = (DataItem)m_table.Items[index];
				FieldDefinition[] columns = getValueColumns(m_table);
				info.StartValues = new object[columns.Length];
				for (int i = 0; i < columns.Length; i++)
					info.StartValues[i] = columns[i].InternalGet(item, false, DataRowVersionEnum.Current, true, true);
				after = new KeyValue(item, columns);
				after.sort(m_rowsetSortOrder);
			}
			m_internalLoader.FetchData(m_filter, info, null, null, false);

			CacheSynchronizer page = new CacheSynchronizer(this, m_internalSession, m_internalSession.ExposedDataSet,
				m_internalSession.InternalDataSet, backward && info.AtEnd, !backward && info.AtEnd);
			try
			{
				page.Reconcile(add, add ? after : null);
			}
			finally
			{
				page.ReleaseDataSets();
			}
			m_atEnd = !backward && page.AtEnd;
			m_table.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
			return page;
		}
	}
}
