using System;
using System.ComponentModel;
using System.Globalization;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// A data set made from a data set definition of a schema: its tables and views filled
	/// with data, held in a DiagramSession.
	/// </summary>
	public class C1DataSet : Component
	{
		private string key;
		private IComponent owner;
		private Schema schema;
		private C1SchemaDef schemaDefComp;
		private DataSetDef dataSetDef;
		private DiagramSession diagramSession;
		private CultureInfo locale = CultureInfo.CurrentCulture;
		private bool caseSensitive;
		private bool constraintsEnabled = true;
		private bool appInfoEnabled;
		private string dataSetDefName = "";
		private SchemaLoader loader;

		/// <summary>Raised with the errors met while rows are edited through bound controls.</summary>
		public event System.Threading.ThreadExceptionEventHandler Error;

		/// <summary>The list change notices the data set's rowsets raise (the NotificationMode of its sessions).</summary>
		internal ListChangedFlags NotificationMode = ListChangedFlags.AdoNet;

		public C1DataSet() {}

		/// <summary>
		/// A data set made from the data set definition of the schema named dataSetDefName. Its
		/// tables are made when first asked for, so that Locale, CaseSensitive and
		/// ConstraintsEnabled set before then apply to them.
		/// </summary>
		public C1DataSet(Schema schema, string dataSetDefName)
		{
			this.dataSetDefName = dataSetDefName;
			SetSchema(schema);
		}

		protected C1DataSet(string key, IComponent owner)
		{
			this.key = key;
			this.owner = owner;
		}

		/// <summary>The component that owns this data set.</summary>
		protected IComponent Owner
		{
			get { return owner; }
		}

		protected bool WAppInfoEnabled
		{
			get { return appInfoEnabled; }
			set { appInfoEnabled = value; }
		}

		public CultureInfo Locale
		{
			get { return locale; }
			set { locale = value; }
		}

		public bool CaseSensitive
		{
			get { return caseSensitive; }
			set { caseSensitive = value; }
		}

		public bool ConstraintsEnabled
		{
			get { return constraintsEnabled; }
			set { constraintsEnabled = value; }
		}

		/// <summary>The schema component the data set's changes are reported to.</summary>
		public C1SchemaDef SchemaDefComp
		{
			get { return schemaDefComp; }
			set { schemaDefComp = value; }
		}

		internal DataSetDef DataSetDef
		{
			get { return dataSetDef; }
		}

		/// <summary>The name of the data set definition the data set is made from.</summary>
		public string DataSetDefName
		{
			get { return dataSetDefName; }
			set { dataSetDefName = value; }
		}

		/// <summary>The schema the data set is made from.</summary>
		public Schema Schema
		{
			get { return schema; }
		}

		internal DiagramSession DiagramSession
		{
			get { return diagramSession; }
		}

		private void EnsureStructure()
		{
			if (loader == null)
				RefreshStructure();
		}

		protected void SetSchema(Schema schema)
		{
			this.schema = schema;
		}

		/// <summary>Makes the data set's tables anew from its schema and data set definition.</summary>
		protected virtual void RefreshStructure()
		{
			dataSetDef = schema.DataSetDefs[dataSetDefName];
			if (dataSetDef == null)
				throw new ArgumentException(ErrorMessages.UnknownDataSetDef + dataSetDefName);
			// Accepted and rejected changes are reported to the schema component; a data set made
			// from a schema alone gets one holding that schema.
			if (schemaDefComp == null)
			{
				schemaDefComp = new C1SchemaDef();
				schemaDefComp.Schema = schema;
			}
			diagramSession = new DiagramSession(this, dataSetDef);
			loader = new SchemaLoader(diagramSession);
			loader.Load();
			schemaDefComp.AttachLogic(diagramSession, dataSetDef);
			diagramSession.RowsetSession.SetRowsetsMode(true);
		}

		/// <summary>
		/// Writes the changes of the data set's tables to the database in one transaction per
		/// connection, calling the schema component's update hooks; the rows written are accepted.
		/// </summary>
		public void Update()
		{
			EnsureStructure();
			new DataSetUpdater(diagramSession, schemaDefComp).Update();
		}

		/// <summary>Fills the tables and views of the data set from the database.</summary>
		public void Fill()
		{
			Fill(new FilterConditions());
		}

		/// <summary>
		/// Fills the tables and views of the data set from the database, the rows of a view limited
		/// by its filter conditions. Relations are checked once every view is filled, and not at all
		/// where a view is virtual (it holds a page of its rows at a time); a fill that fails leaves
		/// the data set empty.
		/// </summary>
		public void Fill(FilterConditions filter)
		{
			EnsureStructure();
			RowsetSession rowsetSession = diagramSession.RowsetSession;
			bool enforceConstraints = rowsetSession.EnforceConstraints;
			foreach (TableView tableView in dataSetDef.TableViews)
			{
				if (tableView.DataAccessMode == DataAccessModeEnum.VirtualUnlimited || tableView.DataAccessMode == DataAccessModeEnum.VirtualAutomatic)
					enforceConstraints = false;
			}
			rowsetSession.EnforceConstraints = false;
			try
			{
				rowsetSession.ClearAll();
				loader.FetchData(filter, null, null, null, false);
				rowsetSession.EnforceConstraints = enforceConstraints;
			}
			catch
			{
				// A fill that fails leaves the data set empty, and its error is the one raised.
				rowsetSession.ClearAll();
				rowsetSession.EnforceConstraints = enforceConstraints;
				throw;
			}
		}

		/// <summary>The data table of the table view of that name; null if the data set has none.</summary>
		public C1DataTable GetTableView(string name)
		{
			EnsureStructure();
			TableView tableView = dataSetDef.TableViews[name];
			Rowset rowset = tableView == null ? null : diagramSession.GetDataGenerator(tableView);
			return rowset == null ? null : rowset.DataTable;
		}

		/// <summary>The data table of the schema table of that name; null if the data set has none.</summary>
		public C1DataTable GetTable(string name)
		{
			EnsureStructure();
			Table table = schema.Tables[name];
			Rowset rowset = table == null ? null : diagramSession.GetDataTable(table);
			return rowset == null ? null : rowset.DataTable;
		}

		/// <summary>Whether the rows of the table view are kept in memory rather than fetched.</summary>
		internal bool IsMemoryResident(TableView tableView)
		{
			return tableView.MemoryResident;
		}

		/// <summary>Reports an error met while rows are edited to the Error listeners.</summary>
		internal void NotifyEvent(DataSetEventStatusEnum status, Exception e)
		{
			if (Error != null && status == DataSetEventStatusEnum.ErrorsOccured)
				Error(this, new System.Threading.ThreadExceptionEventArgs(e));
		}
	}
}
