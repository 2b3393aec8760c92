using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Text;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// The component that holds a schema and hears of the changes made to the data sets made from it.
	/// </summary>
	public class C1SchemaDef : Component, ISupportInitialize
	{
		private string key;
		private IComponent owner;
		private Schema schema;
		private Bitmap dummyImage;
		private DiagramSessionPools objectPool;
		private ArrayList logics = new ArrayList();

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

		/// <summary>The schema the component holds.</summary>
		public Schema Schema
		{
			get { return schema; }
			set { schema = value; }
		}

		/// <summary>The schema as the XML Schema.Save writes; setting it loads the schema from that XML.</summary>
		public string SerializedSchemaXML
		{
			get
			{
				if (schema == null)
					return "";
				MemoryStream stream = new MemoryStream();
				schema.Save(stream);
				return Encoding.UTF8.GetString(stream.ToArray());
			}
			set
			{
				schema = Schema.Load(new MemoryStream(Encoding.UTF8.GetBytes(value)));
			}
		}

		/// <summary>The picture the component shows in a designer; the schema does not depend on it.</summary>
		public Bitmap DummyImage
		{
			get { return dummyImage; }
			set { dummyImage = value; }
		}

		/// <summary>The schema XML kept in the owner's resources under the component's name and ".SerializedSchemaXML".</summary>
		public string GetSchemaFromResources(ResourceManager resources, string name, object owner)
		{
			return resources.GetString(name + ".SerializedSchemaXML");
		}

		/// <summary>The pools of data sessions the component shares.</summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public virtual DiagramSessionPools ObjectPool
		{
			get { return objectPool; }
			set { objectPool = value; }
		}

		/// <summary>A logic component names this component as its SchemaComponent.</summary>
		internal void AddLogic(BaseLogic logic)
		{
			if (!logics.Contains(logic))
				logics.Add(logic);
		}

		internal void RemoveLogic(BaseLogic logic)
		{
			logics.Remove(logic);
		}

		/// <summary>
		/// Joins the logic components that name this component to a data set whose tables were
		/// just made: rows of a table named by a C1TableLogic are made as TableRow on it, rows of the
		/// views of a data set definition named by a C1DataSetLogic as DataSetRow on it, and the
		/// data tables of those rowsets get the logic that hears of their new rows.
		/// </summary>
		internal void AttachLogic(DiagramSession session, DataSetDef dataSetDef)
		{
			foreach (BaseLogic logic in logics)
			{
				C1TableLogic tableLogic = logic as C1TableLogic;
				if (tableLogic != null)
				{
					Table table = dataSetDef.Schema.Tables[tableLogic.Table];
					if (table == null)
						continue;
					Rowset rowset = session.GetDataTable(table);
					if (rowset != null)
					{
						rowset.rowPrototype = new TableRow(tableLogic);
						rowset.DataTable.Logic = logic;
					}
					continue;
				}
				C1DataSetLogic dataSetLogic = logic as C1DataSetLogic;
				if (dataSetLogic == null || dataSetDef.Schema.DataSetDefs[dataSetLogic.DataSetDef] != dataSetDef)
					continue;
				foreach (TableView tableView in dataSetDef.TableViews)
				{
					Rowset rowset = session.GetDataGenerator(tableView);
					if (rowset != null)
					{
						rowset.rowPrototype = new DataSetRow(dataSetLogic);
						rowset.DataTable.Logic = logic;
					}
				}
			}
		}

		public void BeginInit() {}

		public void EndInit() {}

		/// <summary>Called before the changes of a data set are written to the database; a status other than Continue stops the update.</summary>
		protected virtual DataSetEventStatusEnum OnBeforeUpdate(string diagramName, DiagramSession diagramSession)
		{
			return DataSetEventStatusEnum.Continue;
		}

		/// <summary>Called after the changes of a data set were written (or failed with errors).</summary>
		protected virtual DataSetEventStatusEnum OnAfterUpdate(string diagramName, DiagramSession diagramSession,
			DataSetEventStatusEnum status, Exception errors)
		{
			return status;
		}

		/// <summary>Called before a row is written; the commands may be replaced.</summary>
		protected virtual RowEventStatusEnum OnBeforeUpdateRow(DiagramSession diagramSession, string diagramName, C1DataRow row,
			ref object insertCommand, ref object deleteCommand, ref object updateCommand, ref object selectCommand)
		{
			return RowEventStatusEnum.Continue;
		}

		/// <summary>Called after a row was written (or failed with errors).</summary>
		protected virtual RowEventStatusEnum OnAfterUpdateRow(DiagramSession diagramSession, string diagramName, C1DataRow row,
			RowEventStatusEnum status, ref Exception errors, ref SqlResultStatusEnum sqlStatus,
			object insertCommand, object deleteCommand, object updateCommand, object selectCommand)
		{
			return status;
		}

		/// <summary>Called before the SELECT of a table view is made; the command and SQL may be replaced.</summary>
		protected virtual DataSetEventStatusEnum OnBeforeGenerateSql(TableView diagEntity, FilterConditions filter,
			DataSetEventStatusEnum status, ref object command, ref string sql)
		{
			return status;
		}

		/// <summary>Called after the SELECT of a table view was made from its clauses.</summary>
		protected virtual DataSetEventStatusEnum OnAfterGenerateSql(TableView diagEntity, FilterConditions filter,
			DataSetEventStatusEnum status, ref object command, ref string sql, string clauseFields,
			string clauseFrom, string clauseWhere, string clauseOrderBy)
		{
			return status;
		}

		// The update of a data set and the fetch call the hooks through these.
		internal DataSetEventStatusEnum BeforeUpdate(string diagramName, DiagramSession diagramSession)
		{
			return OnBeforeUpdate(diagramName, diagramSession);
		}

		internal DataSetEventStatusEnum AfterUpdate(string diagramName, DiagramSession diagramSession,
			DataSetEventStatusEnum status, Exception errors)
		{
			return OnAfterUpdate(diagramName, diagramSession, status, errors);
		}

		internal RowEventStatusEnum BeforeUpdateRow(DiagramSession diagramSession, string diagramName, C1DataRow row,
			ref object insertCommand, ref object deleteCommand, ref object updateCommand, ref object selectCommand)
		{
			return OnBeforeUpdateRow(diagramSession, diagramName, row, ref insertCommand, ref deleteCommand, ref updateCommand, ref selectCommand);
		}

		internal RowEventStatusEnum AfterUpdateRow(DiagramSession diagramSession, string diagramName, C1DataRow row,
			RowEventStatusEnum status, ref Exception errors, ref SqlResultStatusEnum sqlStatus,
			object insertCommand, object deleteCommand, object updateCommand, object selectCommand)
		{
			return OnAfterUpdateRow(diagramSession, diagramName, row, status, ref errors, ref sqlStatus,
				insertCommand, deleteCommand, updateCommand, selectCommand);
		}

		internal DataSetEventStatusEnum BeforeGenerateSql(TableView tableView, FilterConditions filter,
			DataSetEventStatusEnum status, ref object command, ref string sql)
		{
			return OnBeforeGenerateSql(tableView, filter, status, ref command, ref sql);
		}

		internal DataSetEventStatusEnum AfterGenerateSql(TableView tableView, FilterConditions filter,
			DataSetEventStatusEnum status, ref object command, ref string sql, string clauseFields,
			string clauseFrom, string clauseWhere, string clauseOrderBy)
		{
			return OnAfterGenerateSql(tableView, filter, status, ref command, ref sql, clauseFields, clauseFrom, clauseWhere, clauseOrderBy);
		}

		/// <summary>
		/// Called after the changes of a table, or of one row when row is not null, were accepted:
		/// the accepted values are the rows' own now, and a cached data set's changes manager
		/// keeps them, to apply them when it is filled from the cache.
		/// </summary>
		internal void DataSet_AfterTablesAccept(DiagramSession session, DataSetDef dataSetDef, C1DataTable table, C1DataRow row)
		{
			if (session.CachedDataChangesManager != null)
				session.CachedDataChangesManager.Add(session, table, row);
		}

		/// <summary>
		/// Called after the changes of a table, or of one row when row is not null, were rejected:
		/// each row rolled back is told so (its AfterChanges callback).
		/// </summary>
		internal void DataSet_AfterTablesReject(DiagramSession session, DataSetDef dataSetDef, C1DataTable table, C1DataRow row)
		{
			if (row != null)
			{
				row.ItemHandle.OnAfterChanges();
				return;
			}
			foreach (C1DataRow each in table.Rows)
				each.ItemHandle.OnAfterChanges();
		}
	}
}
