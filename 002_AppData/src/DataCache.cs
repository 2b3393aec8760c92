using System;
using System.Collections;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// The cache of a rowset's rows in a virtual access mode: the pages fetched, kept in step
	/// with the rowset by CacheSynchronizer.
	/// </summary>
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
		/// <summary>The most rows the cache keeps.</summary>
		internal int m_cachingPolicy;
		internal UpdateMode m_updateMode = UpdateMode.None;
		/// <summary>Per storage table name, the view that orders its rows; null when none.</summary>
		internal Hashtable m_pattern;

		internal DataCache(DiagramSession session, Rowset table)
		{
			m_diagramSession = session;
			m_table = table;
			m_rowsetTable = table.Entity as TableView;
		}

		/// <summary>The columns whose values identify a row of the rowset.</summary>
		internal FieldDefinition[] getValueColumns(Rowset rowset)
		{
			throw new NotImplementedException();
		}

		internal void refreshModStamp()
		{
			throw new NotImplementedException();
		}

		/// <summary>Drops the cached rows.</summary>
		internal void RU()
		{
			throw new NotImplementedException();
		}

		/// <summary>Stores the rows just fetched with the filter, in the given sort.</summary>
		internal void CachedDataTable(FilterConditions filter, VirtualFetchInfo virtualFetchInfo, string sort)
		{
			throw new NotImplementedException();
		}
	}
}
