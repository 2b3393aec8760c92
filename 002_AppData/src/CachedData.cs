using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using System.Threading;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// The cache of the data fetched for the data set definitions of a schema, stored where the
	/// definition's CacheProperties say. SchemaLoader.FetchData locks it for the whole fetch.
	/// </summary>
	/// <remarks>
	/// One manager serves a data set definition in the process. Its state maps each table view,
	/// with the definition's name and the view's filter conditions, to an entry: the data sets
	/// stored by one fetch. With CacheStorage File the state and the entries are files in
	/// CacheStoragePath (the temporary folder when empty), and the state file stays open for
	/// this process alone while locked; with Memory they stay in the manager. At most MaxCount
	/// entries are kept: the one used longest ago goes first.
	/// </remarks>
	internal class CachedDataManager
	{
		private static Hashtable managers = new Hashtable();

		private CacheProperties properties;
		private Hashtable entries = new Hashtable();
		private int stamp;
		private int key;
		private FileStream stateFile;

		[Serializable]
		private class Entry
		{
			internal int Stamp;
			internal byte[] Data;
			internal string FileName;
			internal StringCollection ReusedEntities;
		}

		private CachedDataManager(CacheProperties properties)
		{
			this.properties = properties;
		}

		/// <summary>The manager of the data set definition; null when its CacheProperties do not cache it.</summary>
		internal static CachedDataManager For(DataSetDef dataSetDef)
		{
			if (dataSetDef.CacheProperties == null || dataSetDef.CacheProperties.CacheMode != CacheModeEnum.Always)
				return null;
			lock (managers)
			{
				if (managers[dataSetDef] == null)
					managers[dataSetDef] = new CachedDataManager(dataSetDef.CacheProperties);
				return (CachedDataManager)managers[dataSetDef];
			}
		}

		/// <summary>Whether the data set's definition is cached: InWebForms caches only in a web application, which this is not.</summary>
		internal bool IsCached(C1DataSet dataSet)
		{
			return dataSet != null && dataSet.DataSetDef.CacheProperties.CacheMode == CacheModeEnum.Always;
		}

		/// <summary>Reads the state stored under the key and keeps it from other processes until UnlockState.</summary>
		internal void LoadStateAndLock(int key)
		{
			this.key = key;
			if (properties.CacheStorage != CacheStorageEnum.File)
				return;
			string path = StoragePath("DataCache_" + key.ToString("X8", CultureInfo.InvariantCulture) + ".state");
			for (int wait = 0; stateFile == null; wait += 50)
			{
				try
				{
					stateFile = new FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None);
				}
				catch (IOException)
				{
					if (wait > 30000)
						throw;
					Thread.Sleep(50);
				}
			}
			entries = new Hashtable();
			stamp = 0;
			if (stateFile.Length != 0)
			{
				object[] state = (object[])new BinaryFormatter().Deserialize(stateFile);
				entries = (Hashtable)state[0];
				stamp = (int)state[1];
			}
		}

		internal void SaveState()
		{
			if (stateFile == null)
				return;
			stateFile.SetLength(0);
			new BinaryFormatter().Serialize(stateFile, new object[] { entries, stamp });
			stateFile.Flush();
		}

		internal void UnlockState()
		{
			if (stateFile != null)
				stateFile.Close();
			stateFile = null;
		}

		internal int GetUniqueStamp()
		{
			return ++stamp;
		}

		/// <summary>The cached data of the table view fetched with the filter, or null.</summary>
		internal CachedDataSet GetData(string diagramName, FilterConditions filter, string tableViewName, int stamp)
		{
			Entry entry = (Entry)entries[EntryKey(diagramName, filter, tableViewName)];
			if (entry == null)
				return null;
			byte[] data = entry.Data;
			if (entry.FileName != null)
			{
				string path = StoragePath(entry.FileName);
				if (!File.Exists(path))
					return null;
				data = File.ReadAllBytes(path);
			}
			entry.Stamp = stamp;
			return new CachedDataSet((SerializableDataSet)Read(data, properties.CacheCompressed), new CachedDataSetInfo(entry.ReusedEntities));
		}

		internal void Add(string diagramName, FilterConditions filter, string[] tableViewNames, CachedDataSet data)
		{
			Entry entry = new Entry();
			entry.Stamp = GetUniqueStamp();
			entry.ReusedEntities = data.Info.ReusedEntities;
			byte[] bytes = Write(data.Data, properties.CacheCompressed);
			if (stateFile == null)
				entry.Data = bytes;
			else
			{
				entry.FileName = "DataCache_" + key.ToString("X8", CultureInfo.InvariantCulture) + "_" + entry.Stamp.ToString(CultureInfo.InvariantCulture) + ".data";
				File.WriteAllBytes(StoragePath(entry.FileName), bytes);
			}
			foreach (string name in tableViewNames)
				entries[EntryKey(diagramName, filter, name)] = entry;

			ArrayList kept = new ArrayList();
			foreach (Entry each in entries.Values)
			{
				if (!kept.Contains(each))
					kept.Add(each);
			}
			while (kept.Count > Math.Max(1, properties.MaxCount))
			{
				Entry oldest = (Entry)kept[0];
				foreach (Entry each in kept)
				{
					if (each.Stamp < oldest.Stamp)
						oldest = each;
				}
				kept.Remove(oldest);
				foreach (object name in new ArrayList(entries.Keys))
				{
					if (entries[name] == oldest)
						entries.Remove(name);
				}
				if (oldest.FileName != null)
					File.Delete(StoragePath(oldest.FileName));
			}
		}

		private string StoragePath(string fileName)
		{
			string folder = properties.CacheStoragePath;
			return Path.Combine(folder == null || folder.Length == 0 ? Path.GetTempPath() : folder, fileName);
		}

		/// <summary>The definition, the table view and the text of the filter conditions on that view.</summary>
		private static string EntryKey(string diagramName, FilterConditions filter, string tableViewName)
		{
			StringBuilder text = new StringBuilder(diagramName).Append('\n').Append(tableViewName);
			if (filter != null)
			{
				foreach (FilterCondition condition in filter)
				{
					if (condition.TableView == null || condition.TableView.Name != tableViewName)
						continue;
					text.Append('\n').Append(condition.IsCustom).Append(condition.CriteriaApplyDirectly).Append(condition.Criteria);
					for (int i = 0; i < condition.FieldNames.Count; i++)
					{
						object value = condition.Values[i];
						text.Append('\n').Append(condition.FieldNames[i]).Append('=')
							.Append(value == null ? "" : value.GetType().Name + ":" + Convert.ToString(value, CultureInfo.InvariantCulture));
					}
				}
			}
			return text.ToString();
		}

		internal static byte[] Write(object value, bool compressed)
		{
			MemoryStream stream = new MemoryStream();
			using (Stream target = compressed ? (Stream)new GZipStream(stream, CompressionMode.Compress) : stream)
				new BinaryFormatter().Serialize(target, value);
			return stream.ToArray();
		}

		internal static object Read(byte[] data, bool compressed)
		{
			Stream stream = new MemoryStream(data);
			if (compressed)
				stream = new GZipStream(stream, CompressionMode.Decompress);
			using (stream)
				return new BinaryFormatter().Deserialize(stream);
		}
	}

	/// <summary>
	/// The store of the changes made to cached data sets, applied again when they are filled from the cache.
	/// </summary>
	/// <remarks>
	/// The changes are the rows of simple tables as they stood when accepted. They are kept for
	/// the data set definition, in a file in ChangesCacheStoragePath (the temporary folder when
	/// empty) with ChangesCacheStorage File, or in the manager with Memory.
	/// </remarks>
	internal class CachedDataChangesManager
	{
		private static Hashtable managers = new Hashtable();

		private DataSetDef dataSetDef;
		private DataSetChanges changes;

		private CachedDataChangesManager(DataSetDef dataSetDef)
		{
			this.dataSetDef = dataSetDef;
		}

		/// <summary>The changes manager of the data set definition; null when its CacheProperties do not cache it.</summary>
		internal static CachedDataChangesManager For(DataSetDef dataSetDef)
		{
			if (dataSetDef.CacheProperties == null || dataSetDef.CacheProperties.CacheMode != CacheModeEnum.Always)
				return null;
			lock (managers)
			{
				if (managers[dataSetDef] == null)
					managers[dataSetDef] = new CachedDataChangesManager(dataSetDef);
				return (CachedDataChangesManager)managers[dataSetDef];
			}
		}

		/// <summary>The changes kept for the data set, or null.</summary>
		internal DataSetChanges GetChanges(C1DataSet dataSet)
		{
			lock (this)
			{
				CacheProperties properties = dataSetDef.CacheProperties;
				if (properties.ChangesCacheStorage != CacheStorageEnum.File)
					return changes;
				string path = StoragePath();
				return File.Exists(path) ? (DataSetChanges)CachedDataManager.Read(File.ReadAllBytes(path), properties.ChangesCacheCompressed) : null;
			}
		}

		/// <summary>Keeps the accepted values of the row, or of every row of the table when row is null.</summary>
		internal void Add(DiagramSession session, C1DataTable table, C1DataRow row)
		{
			lock (this)
			{
				DataSetChanges kept = GetChanges(session.DataSet);
				if (kept == null)
					kept = new DataSetChanges();
				if (row != null)
					kept.Add(row.ItemHandle);
				else
				{
					foreach (DataItem item in table.Rowset.Items)
						kept.Add(item);
				}
				CacheProperties properties = dataSetDef.CacheProperties;
				if (properties.ChangesCacheStorage != CacheStorageEnum.File)
					changes = kept;
				else
					File.WriteAllBytes(StoragePath(), CachedDataManager.Write(kept, properties.ChangesCacheCompressed));
			}
		}

		private string StoragePath()
		{
			string folder = dataSetDef.CacheProperties.ChangesCacheStoragePath;
			return Path.Combine(folder == null || folder.Length == 0 ? Path.GetTempPath() : folder,
				"DataChanges_" + dataSetDef.Name.GetHashCode().ToString("X8", CultureInfo.InvariantCulture) + ".data");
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

	/// <summary>The changes made to a cached data set: per simple table and key, the values of its fields.</summary>
	[Serializable]
	internal class DataSetChanges
	{
		/// <summary>Of each changed row: the storage table name, the key values, the field columns and their values.</summary>
		internal ArrayList Rows = new ArrayList();

		/// <summary>Keeps the item's row of its simple table (the table row behind a view row), in place of one kept before.</summary>
		internal void Add(DataItem item)
		{
			SimpleTableView view = item.Rowset as SimpleTableView;
			if (view != null)
				item = view.ViewLink.FindSlaveItem(item.RowIndex);
			SimpleTable2 table = item == null ? null : item.Rowset as SimpleTable2;
			if (table == null || table.ColumnArray == null || !item.StorageRow.IsLive)
				return;
			object[] key = new object[table.ColumnArray.Length];
			for (int i = 0; i < key.Length; i++)
				key[i] = item.StorageRow[((ColumnField)table.ColumnArray[i]).StorageColumn];
			int[] columns = new int[table.Columns.Count];
			object[] values = new object[columns.Length];
			for (int i = 0; i < columns.Length; i++)
			{
				columns[i] = ((ColumnField)table.Columns[i]).StorageColumn;
				values[i] = item.StorageRow[columns[i]];
			}
			for (int i = Rows.Count - 1; i >= 0; i--)
			{
				object[] kept = (object[])Rows[i];
				if ((string)kept[0] == table.Storage.TableName && new KeyValue((object[])kept[1], table).CompareTo(new KeyValue(key, table)) == 0)
					Rows.RemoveAt(i);
			}
			Rows.Add(new object[] { table.Storage.TableName, key, columns, values });
		}
	}

	/// <summary>Copies cached data and kept changes into the rowsets of a session.</summary>
	internal class DataSetChangesApplier
	{
		private DiagramSession session;

		internal DataSetChangesApplier(DiagramSession session)
		{
			this.session = session;
		}

		/// <summary>
		/// Fills the table views found in the cache (table view → CachedDataSet) as a fetch does:
		/// each view row on its table rows (one per relation node of a composite view), found by
		/// key or added. The kept changes are applied after, by ApplyChanges.
		/// </summary>
		internal void ApplyMemoryResident(ListDictionary memoryResident, DataSetChanges changes)
		{
			foreach (DictionaryEntry found in memoryResident)
			{
				TableView tableView = (TableView)found.Key;
				Rowset view = session.GetDataGenerator(tableView);
				SerializableDataSet data = ((CachedDataSet)found.Value).Data;
				ArrayList links = new ArrayList();
				if (view is SimpleTableView)
					links.Add(((SimpleTableView)view).ViewLink);
				else
				{
					CompositeBuilder parts = session.GetTableViewProvider(tableView);
					for (int i = 0; i < parts.m_totalCount; i++)
						links.Add(parts.GetConnectionTableView(i).m_tableViewGenerator);
				}
				foreach (DataRow cachedRow in data.InternalDataSet.Tables[view.Storage.TableName].Rows)
				{
					object[] values = new object[view.Storage.Columns.Count];
					for (int i = 0; i < values.Length; i++)
						values[i] = DBNull.Value;
					foreach (RowsetReference link in links)
					{
						// -1: an outer join found no row.
						values[link.Index] = cachedRow[link.Index];
						if (cachedRow[link.Index] is DBNull || Convert.ToInt32(cachedRow[link.Index]) < 0)
							continue;
						SimpleTable2 table = (SimpleTable2)link.ChildRowset;
						DataRow cachedTableRow = data.ExposedDataSet.Tables[table.Storage.TableName].Rows[Convert.ToInt32(cachedRow[link.Index])];
						values[link.Index] = TableRow(table, cachedTableRow.ItemArray);
						// A looked-up row is found again through the data relation at first read.
						if (link is TimestampRelationNode)
							values[((TimestampRelationNode)link).TimestampOrdinal] = -2L;
					}
					view.AddRow(values);
				}
				foreach (RowsetReference link in links)
					link.ChildRowset.RaiseListChanged(System.ComponentModel.ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
				if (view is CompositeTableView)
					((CompositeTableView)view).CompositeTable.RaiseListChanged(System.ComponentModel.ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
				view.RaiseListChanged(System.ComponentModel.ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
			}
		}

		/// <summary>The index of the table's row with the key of the values; a new row of them when there is none.</summary>
		private static int TableRow(SimpleTable2 table, object[] values)
		{
			if (table.ColumnArray != null)
			{
				object[] key = new object[table.ColumnArray.Length];
				for (int k = 0; k < key.Length; k++)
					key[k] = values[((ColumnField)table.ColumnArray[k]).StorageColumn];
				int index = table.FindRowIndex(key);
				if (index != -1)
					return index;
			}
			return table.AddRow(values).RowIndex;
		}

		/// <summary>Gives each kept row's values to the row of its table with that key, accepted; a row not there is added.</summary>
		internal void ApplyChanges(DataSetChanges changes)
		{
			foreach (object[] change in changes.Rows)
			{
				StorageDataTable storage = session.ExposedDataSet.Tables[(string)change[0]] as StorageDataTable;
				SimpleTable2 table = storage == null ? null : storage.Rowset as SimpleTable2;
				if (table == null)
					continue;
				int[] columns = (int[])change[2];
				object[] values = (object[])change[3];
				int index = table.FindRowIndex((object[])change[1]);
				if (index == -1)
				{
					object[] row = new object[storage.Columns.Count];
					for (int i = 0; i < row.Length; i++)
						row[i] = DBNull.Value;
					for (int i = 0; i < columns.Length; i++)
						row[columns[i]] = values[i];
					table.AddRow(row);
					continue;
				}
				StorageRow storageRow = ((DataItem)table.Items[index]).StorageRow;
				for (int i = 0; i < columns.Length; i++)
					storageRow[columns[i]] = values[i];
				storageRow.AcceptChanges();
			}
		}
	}
}
