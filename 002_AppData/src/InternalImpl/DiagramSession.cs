using System;
using System.Collections;
using System.Data;
using App.Data.SchemaObjects;

namespace App.Data.InternalImpl
{
	/// <summary>
	/// The run-time state of one data set definition in a data set: the rowsets made for its
	/// tables and table views, their columns and relations, and the data sets that store them.
	/// </summary>
	public class DiagramSession
	{
		private C1DataSet dataSet;
		private Diagram ownerDiagram;
		private DataSet exposedDataSet;
		private DataSet internalDataSet;
		private RowsetSession rowsetSession;
		private QueryHandler queryHandler;
		private CachedDataManager cachedDataManager;
		private CachedDataChangesManager cachedDataChangesManager;
		private Hashtable dataTables = new Hashtable();
		private Hashtable tableColumns = new Hashtable();
		private Hashtable dataGenerators = new Hashtable();
		private Hashtable mappings = new Hashtable();
		private Hashtable relations = new Hashtable();
		private Hashtable compositeTableMaps = new Hashtable();

		internal DiagramSession(C1DataSet dataSet, Diagram ownerDiagram)
		{
			this.dataSet = dataSet;
			this.ownerDiagram = ownerDiagram;
			exposedDataSet = new DataSet(ownerDiagram.Name);
			internalDataSet = new DataSet(ownerDiagram.Name);
			rowsetSession = new RowsetSession(dataSet, exposedDataSet, internalDataSet);
			queryHandler = new QueryHandler();
			// A data set definition whose CacheProperties cache it shares its managers with the
			// other sessions of that definition.
			DataSetDef dataSetDef = ownerDiagram as DataSetDef;
			if (dataSetDef != null)
			{
				cachedDataManager = CachedDataManager.For(dataSetDef);
				cachedDataChangesManager = CachedDataChangesManager.For(dataSetDef);
			}
		}

		internal C1DataSet DataSet
		{
			get { return dataSet; }
		}

		/// <summary>The data set definition (or composite table definition) this session is made from.</summary>
		internal Diagram OwnerDiagram
		{
			get { return ownerDiagram; }
		}

		/// <summary>The data set that stores the rows of the tables, with the data relations between them.</summary>
		internal DataSet ExposedDataSet
		{
			get { return exposedDataSet; }
		}

		/// <summary>The data set that stores the rows of the table views.</summary>
		internal DataSet InternalDataSet
		{
			get { return internalDataSet; }
		}

		internal RowsetSession RowsetSession
		{
			get { return rowsetSession; }
		}

		internal QueryHandler QueryHandler
		{
			get { return queryHandler; }
		}

		/// <summary>The cache of fetched data, or null when the data set definition is not cached.</summary>
		internal CachedDataManager CachedDataManager
		{
			get { return cachedDataManager; }
		}

		internal CachedDataChangesManager CachedDataChangesManager
		{
			get { return cachedDataChangesManager; }
		}

		internal void AddDataTable(SimpleTable table, Rowset rowset)
		{
			dataTables[table] = rowset;
		}

		internal Rowset GetDataTable(Table table)
		{
			return (Rowset)dataTables[table];
		}

		internal void AddTableColumn(SimpleTable table, TableField field, FieldDefinition column)
		{
			tableColumns[field] = column;
		}

		internal FieldDefinition GetTableColumn(SimpleTable table, TableField field)
		{
			return (FieldDefinition)tableColumns[field];
		}

		internal void AddDataGenerator(TableView tableView, Rowset rowset)
		{
			dataGenerators[tableView] = rowset;
		}

		/// <summary>The rowset made for the table view.</summary>
		internal Rowset GetDataGenerator(TableView tableView)
		{
			return (Rowset)dataGenerators[tableView];
		}

		internal void AddMapping(TableView tableView, TableViewField field, FieldDefinition column)
		{
			mappings[field] = column;
		}

		/// <summary>Registers the data relation made for a schema relation; reverse tells that its direction is opposite.</summary>
		internal void AddRelation(Relation relation, DataRelation dataRelation, bool reverse)
		{
			relations[relation] = new object[] { dataRelation, reverse };
		}

		internal DataRelation GetDataRelations(Relation relation, out bool reverse)
		{
			object[] entry = (object[])relations[relation];
			reverse = entry != null && (bool)entry[1];
			return entry == null ? null : (DataRelation)entry[0];
		}

		internal void AddCompositeTableMap(TableView tableView, CompositeBuilder builder)
		{
			compositeTableMaps[tableView] = builder;
		}

		internal CompositeBuilder GetTableViewProvider(TableView tableView)
		{
			return (CompositeBuilder)compositeTableMaps[tableView];
		}
	}

	/// <summary>
	/// Raises the executing and executed notices of the fetch of a data set definition.
	/// </summary>
	internal class QueryHandler
	{
		/// <summary>Before the fetch; no component listens to the fetch yet, so the notice goes nowhere.</summary>
		internal void HandleDiagramExecuting(DiagramSession session, string diagramName, TableView tableView, FilterConditions filter,
			DataSetEventStatusEnum status, Exception errors, string sql, ref IDataReader reader)
		{
		}

		/// <summary>After the fetch, failed or not; no component listens to the fetch yet, so the notice goes nowhere.</summary>
		internal void HandleDiagramExecuted(DiagramSession session, string diagramName, TableView tableView, FilterConditions filter,
			DataSetEventStatusEnum status, Exception errors, string sql, IDataReader reader)
		{
		}
	}
}
