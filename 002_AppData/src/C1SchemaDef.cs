using System;
using System.ComponentModel;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// The component that holds a schema and hears of the changes made to the data sets made from it.
	/// </summary>
	public class C1SchemaDef : Component
	{
		private string key;
		private IComponent owner;

		public C1SchemaDef() {}

		protected C1SchemaDef(string key, IComponent owner)
		{
			this.key = key;
			this.owner = owner;
		}

		protected IComponent Owner
		{
			get { return owner; }
		}

		/// <summary>Called after the changes of a table, or of one row when row is not null, were accepted.</summary>
		internal void DataSet_AfterTablesAccept(DiagramSession session, DataSetDef dataSetDef, C1DataTable table, C1DataRow row)
		{
			throw new NotImplementedException();
		}

		/// <summary>Called after the changes of a table, or of one row when row is not null, were rejected.</summary>
		internal void DataSet_AfterTablesReject(DiagramSession session, DataSetDef dataSetDef, C1DataTable table, C1DataRow row)
		{
			throw new NotImplementedException();
		}
	}
}
