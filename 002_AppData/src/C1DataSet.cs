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

		/// <summary>The list change notices the data set's rowsets raise (the NotificationMode of its sessions).</summary>
		internal ListChangedFlags djc = ListChangedFlags.AdoNet;

		public C1DataSet() {}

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

		internal DiagramSession DiagramSession
		{
			get { return diagramSession; }
		}

		protected void SetSchema(Schema schema)
		{
			this.schema = schema;
		}

		/// <summary>Makes the data set's tables anew from its schema and data set definition.</summary>
		protected virtual void RefreshStructure()
		{
			throw new NotImplementedException();
		}

		/// <summary>Whether the rows of the table view are kept in memory rather than fetched.</summary>
		internal bool IsMemoryResident(TableView tableView)
		{
			throw new NotImplementedException();
		}

		/// <summary>Reports an error or status of the data set to its listeners.</summary>
		internal void NotifyEvent(DataSetEventStatusEnum status, Exception e)
		{
			throw new NotImplementedException();
		}
	}
}
