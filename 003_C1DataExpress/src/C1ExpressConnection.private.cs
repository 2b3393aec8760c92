/*
 * Two internal components let an express connection or an express table own a data set and a
 * schema definition while routing their behaviour back to the owning C1ExpressConnection.
 * ExpressDataSet rebuilds its structure from the connection's Schema, and when it had no schema
 * definition before the refresh it asks the connection to refresh its data set. ExpressSchemaDef
 * forwards each update and SQL generation hook it overrides to the matching connection method and
 * returns that method's result. It also prefers the connection's object pool over its own. Both
 * classes find the connection through their owner, either directly or through the owning
 * C1ExpressTable.
 */
namespace C1.Data.Express
{
	using System;
	using System.ComponentModel;
	using App.Data;
	using App.Data.InternalImpl;
	using App.Data.SchemaObjects;

	//-------------------------------------------------------------------------------------------
	#region ** class ExpressDataSet

	internal class ExpressDataSet : C1DataSet
	{
		/// <summary>
		/// Passed unchanged to the base constructor; ExpressSchemaDef passes the same value to its
		/// own base.
		/// </summary>
		private const string ComponentKey = "WgGkAWYBqgDWAcMAdQCuAMwA";

		internal ExpressDataSet(System.ComponentModel.IComponent owner) : base(ComponentKey, owner)
		{
		}

		#region ** override methods
		protected override void RefreshStructure()
		{
			// Checked before SetSchema runs, so it records whether a schema definition existed
			// before this refresh. Only in that case is the connection asked to refresh its data
			// set after the base rebuild.
			bool onSchemaRefresh = (SchemaDefComp == null);
			base.SetSchema(OwnerConnection.Schema);
			base.RefreshStructure();
			if (onSchemaRefresh)
			{
				OwnerConnection.RefreshDataSet();
			}
		}
		#endregion

		#region ** internal properties

		/// <summary>
		/// Returns the owner itself when it is a connection, the table's connection when the owner
		/// is an express table, and null otherwise. Callers in this file use the result without a
		/// null check, so the owner must be one of those two.
		/// </summary>
		internal C1ExpressConnection OwnerConnection
		{
			get
			{
				if (base.Owner is C1ExpressConnection)
					return base.Owner as C1ExpressConnection;
				
				if (base.Owner is C1ExpressTable)
					return (base.Owner as C1ExpressTable).ExpressConnection;
				
				return null;
			}
		}

		internal bool AppInfoEnabled
		{
			get
			{
				return base.WAppInfoEnabled;
			}
			set
			{
				base.WAppInfoEnabled = value;
			}
		}
		#endregion
	}
	#endregion

	#region ** class ExpressSchemaDef

	/// <summary>
	/// Each hook below passes its arguments straight to the owning connection, except the diagram
	/// name, which is dropped.
	/// </summary>
	internal class ExpressSchemaDef : C1SchemaDef
	{
		private const string ComponentKey = "WgGkAWYBqgDWAcMAdQCuAMwA";

		internal ExpressSchemaDef(System.ComponentModel.IComponent owner) : base(ComponentKey, owner)
		{
		}

		#region ** override methods
		protected override DataSetEventStatusEnum OnBeforeUpdate(
			string diagramName, DiagramSession diagramSession)
		{
			return OwnerConnection.OnBeforeExpressUpdate();
		}

		protected override DataSetEventStatusEnum OnAfterUpdate(string diagramName, 
			DiagramSession diagramSession, DataSetEventStatusEnum status, Exception errors)
		{
			return OwnerConnection.OnAfterExpressUpdate(status, errors);
		}

		protected override RowEventStatusEnum OnBeforeUpdateRow(
			DiagramSession diagramSession, string diagramName, C1DataRow row, 
			ref object insertCommand, ref object deleteCommand, 
			ref object updateCommand, ref object selectCommand)
		{
			return OwnerConnection.OnBeforeUpdateRow(diagramSession, row,
				ref insertCommand, ref deleteCommand, 
				ref updateCommand, ref selectCommand);
		}

		protected override RowEventStatusEnum OnAfterUpdateRow(
			DiagramSession diagramSession, string diagramName, C1DataRow row, 
			RowEventStatusEnum status, ref Exception errors, ref SqlResultStatusEnum sqlStatus, 
			object insertCommand, object deleteCommand, object updateCommand, object selectCommand)
		{
			return OwnerConnection.OnAfterUpdateRow(diagramSession, row, status, ref errors, 
				ref sqlStatus, insertCommand, deleteCommand, updateCommand, selectCommand);
		}

		protected override DataSetEventStatusEnum OnBeforeGenerateSql(
			TableView diagEntity, FilterConditions filter, DataSetEventStatusEnum status, 
			ref object command, ref string sql)
		{
			return OwnerConnection.OnBeforeGenerateSql(diagEntity, filter, status, ref command, ref sql);
		}

		protected override DataSetEventStatusEnum OnAfterGenerateSql(
			TableView diagEntity, FilterConditions filter, DataSetEventStatusEnum status, 
			ref object command, ref string sql, string clauseFields, 
			string clauseFrom, string clauseWhere, string clauseOrderBy)
		{
			return OwnerConnection.OnAfterGenerateSql(diagEntity, filter, status, ref command, ref sql, 
				clauseFields, clauseFrom, clauseWhere, clauseOrderBy);
		}
		#endregion

		#region ** internal properties
		internal C1ExpressConnection OwnerConnection
		{
			get
			{
				if (base.Owner is C1ExpressConnection)
					return base.Owner as C1ExpressConnection;

				if (base.Owner is C1ExpressTable)
					return (base.Owner as C1ExpressTable).ExpressConnection;
				
				return null;
			}
		}
		#endregion

		#region ** override properties
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override DiagramSessionPools ObjectPool
		{
			get
			{
				// A non-null pool on the connection wins. A value given to the setter is stored in
				// the base, but it is returned only while the connection has no pool.
				if (OwnerConnection.ObjectPool != null)
					return OwnerConnection.ObjectPool;
				return base.ObjectPool;
			}
			set
			{
				base.ObjectPool = value;
			}
		}
		#endregion
	}
	#endregion
}
