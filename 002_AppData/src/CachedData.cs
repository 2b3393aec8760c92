using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using App.Data.InternalImpl;

namespace App.Data
{
	/// <summary>
	/// The cache of the data fetched for the data set definitions of a schema, stored where the
	/// definition's CacheProperties say. SchemaLoader.FetchData locks it for the whole fetch.
	/// </summary>
	internal class CachedDataManager
	{
		internal bool IsCached(C1DataSet dataSet) { throw new NotImplementedException(); }
		internal void LoadStateAndLock(int key) { throw new NotImplementedException(); }
		internal void SaveState() { throw new NotImplementedException(); }
		internal void UnlockState() { throw new NotImplementedException(); }
		internal int GetUniqueStamp() { throw new NotImplementedException(); }

		/// <summary>The cached data of the table view fetched with the filter, or null.</summary>
		internal CachedDataSet GetData(string diagramName, FilterConditions filter, string tableViewName, int stamp)
		{
			throw new NotImplementedException();
		}

		internal void Add(string diagramName, FilterConditions filter, string[] tableViewNames, CachedDataSet data)
		{
			throw new NotImplementedException();
		}
	}

	/// <summary>
	/// The store of the changes made to cached data sets, applied again when they are filled from the cache.
	/// </summary>
	internal class CachedDataChangesManager
	{
		/// <summary>The changes kept for the data set, or null.</summary>
		internal DataSetChanges GetChanges(C1DataSet dataSet)
		{
			throw new NotImplementedException();
		}
	}

	/// <summary>One entry of the data cache: the data and what it was fetched with.</summary>
	internal class CachedDataSet
	{
		private SerializableDataSet data;
		private CachedDataSetInfo info;

		internal CachedDataSet(SerializableDataSet data, CachedDataSetInfo info)
		{
			this.data = data;
			this.info = info;
		}

		internal SerializableDataSet Data
		{
			get { return data; }
		}

		internal CachedDataSetInfo Info
		{
			get { return info; }
		}
	}

	/// <summary>What a cached data set was fetched with: the names of the composite root entities it reused.</summary>
	internal class CachedDataSetInfo
	{
		private StringCollection reusedEntities;

		internal CachedDataSetInfo(StringCollection reusedEntities)
		{
			this.reusedEntities = reusedEntities;
		}

		internal StringCollection ReusedEntities
		{
			get { return reusedEntities; }
		}
	}

	/// <summary>The exposed and internal data sets of a session, in a form that can be stored.</summary>
	[Serializable]
	internal class SerializableDataSet
	{
		private DataSet exposedDataSet;
		private DataSet internalDataSet;

		internal SerializableDataSet(DataSet exposedDataSet, DataSet internalDataSet)
		{
			this.exposedDataSet = exposedDataSet;
			this.internalDataSet = internalDataSet;
		}

		internal DataSet ExposedDataSet
		{
			get { return exposedDataSet; }
		}

		internal DataSet InternalDataSet
		{
			get { return internalDataSet; }
		}
	}

	/// <summary>The changes made to a cached data set.</summary>
	internal class DataSetChanges
	{
	}

	/// <summary>Copies cached data and kept changes into the rowsets of a session.</summary>
	internal class DataSetChangesApplier
	{
		private DiagramSession session;

		internal DataSetChangesApplier(DiagramSession session)
		{
			this.session = session;
		}

		/// <summary>Fills the table views found in the cache (table view → CachedDataSet), leaving out the kept changes.</summary>
		internal void ApplyMemoryResident(ListDictionary memoryResident, DataSetChanges changes)
		{
			throw new NotImplementedException();
		}

		internal void ApplyChanges(DataSetChanges changes)
		{
			throw new NotImplementedException();
		}
	}
}
