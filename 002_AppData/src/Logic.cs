using System;
using System.Collections;
using System.ComponentModel;

namespace App.Data
{
	/// <summary>
	/// Business logic attached to the rows of a table or of a data set definition: each
	/// callback runs when a row of that table changes. The base does nothing.
	/// </summary>
	public abstract class BaseLogic : Component
	{
		private C1SchemaDef schemaComponent;
		private C1SchemaDef schemaPersist;

		/// <summary>The schema component whose data sets the logic works on.</summary>
		public C1SchemaDef SchemaComponent
		{
			get { return schemaComponent; }
			set
			{
				// The component joins its logic to the data sets made after this.
				if (schemaComponent != null)
					schemaComponent.RemoveLogic(this);
				schemaComponent = value;
				if (value != null)
					value.AddLogic(this);
			}
		}

		/// <summary>The schema component the logic's settings are kept with.</summary>
		public C1SchemaDef SchemaPersist
		{
			get { return schemaPersist; }
			set { schemaPersist = value; }
		}

		internal virtual void OnPreAddNew(C1DataTable table) {}
		internal virtual void OnPostAddNew(C1DataRow row, C1DataRow parentRow) {}
		internal virtual void OnPreFieldChanged(C1DataRow row, int fieldNo, ref object val) {}
		internal virtual void OnPostFieldChanged(C1DataRow row, int fieldNo, object val, object oldVal) {}
		internal virtual void OnAfterChanges(C1DataRow row) {}
		internal virtual void OnPreBeginEdit(C1DataRow row) {}
		internal virtual void OnPostBeginEdit(C1DataRow row) {}
		internal virtual void OnPreEndEdit(C1DataRow row, bool modified) {}
		internal virtual void OnPostEndEdit(C1DataRow row, bool modified) {}
		internal virtual void OnPreCancelEdit(C1DataRow row) {}
		internal virtual void OnPostCancelEdit(C1DataRow row) {}
		internal virtual void OnPreEndAddNew(C1DataRow row) {}
		internal virtual void OnPostEndAddNew(C1DataRow row) {}
		internal virtual void OnPreFirstChange(C1DataRow row) {}
		internal virtual void OnPostFirstChange(C1DataRow row) {}
		internal virtual void OnPreDelete(C1DataRow row) {}
		internal virtual void OnPostDelete(C1DataRow row, object[] values) {}
	}

	/// <summary>
	/// Business logic of the rows of one schema table.
	/// </summary>
	public class C1TableLogic : BaseLogic
	{
		private string table = "";

		/// <summary>Raised before a field of a row changes; the handler may change NewValue or throw to refuse the change.</summary>
		public event FieldChangeEventHandler BeforeFieldChange;

		/// <summary>Raised after a field of a row changed.</summary>
		public event FieldChangeEventHandler AfterFieldChange;

		/// <summary>The name of the schema table whose rows the logic works on.</summary>
		public string Table
		{
			get { return table; }
			set { table = value; }
		}

		internal override void OnPreFieldChanged(C1DataRow row, int fieldNo, ref object val)
		{
			if (BeforeFieldChange == null)
				return;
			FieldChangeEventArgs e = new FieldChangeEventArgs(row, row.DataTable.Fields[fieldNo], val, row[fieldNo]);
			BeforeFieldChange(this, e);
			val = e.NewValue;
		}

		internal override void OnPostFieldChanged(C1DataRow row, int fieldNo, object val, object oldVal)
		{
			if (AfterFieldChange != null)
				AfterFieldChange(this, new FieldChangeEventArgs(row, row.DataTable.Fields[fieldNo], val, oldVal));
		}
	}

	/// <summary>
	/// Business logic of the rows of a data set definition; it can also supply child and parent rows.
	/// </summary>
	public class C1DataSetLogic : BaseLogic
	{
		private string dataSetDef = "";

		/// <summary>Raised after a new row of a view of the data set was added (its EndEdit ended the AddNew).</summary>
		public event RowChangeEventHandler AfterEndAddNew;

		/// <summary>The name of the data set definition whose rows the logic works on.</summary>
		public string DataSetDef
		{
			get { return dataSetDef; }
			set { dataSetDef = value; }
		}

		internal override void OnPostEndAddNew(C1DataRow row)
		{
			if (AfterEndAddNew != null)
				AfterEndAddNew(this, new RowChangeEventArgs(row, row.DataTable));
		}

		internal virtual void OnGetChildRows(C1DataRow row, string relationName, ref ArrayList list) {}

		internal virtual C1DataRow OnGetParentRow(C1DataRow row, string relationName)
		{
			return null;
		}
	}

	public delegate void FieldChangeEventHandler(object sender, FieldChangeEventArgs e);

	/// <summary>A field change of a row: the field, the value it had and the value it gets.</summary>
	public class FieldChangeEventArgs : EventArgs
	{
		private C1DataRow row;
		private DataField field;
		private object newValue;
		private object oldValue;

		public FieldChangeEventArgs(C1DataRow row, DataField field, object newValue, object oldValue)
		{
			this.row = row;
			this.field = field;
			this.newValue = newValue;
			this.oldValue = oldValue;
		}

		public C1DataRow Row
		{
			get { return row; }
		}

		public DataField Field
		{
			get { return field; }
		}

		/// <summary>The value the field gets; before the change a handler may set another.</summary>
		public object NewValue
		{
			get { return newValue; }
			set { newValue = value; }
		}

		public object OldValue
		{
			get { return oldValue; }
		}
	}

	public delegate void RowChangeEventHandler(object sender, RowChangeEventArgs e);

	/// <summary>A change of a row of a data table.</summary>
	public class RowChangeEventArgs : EventArgs
	{
		private C1DataRow row;
		private C1DataTable dataTable;

		public RowChangeEventArgs(C1DataRow row, C1DataTable dataTable)
		{
			this.row = row;
			this.dataTable = dataTable;
		}

		public C1DataRow Row
		{
			get { return row; }
		}

		public C1DataTable DataTable
		{
			get { return dataTable; }
		}
	}

	/// <summary>
	/// The base of a service that serves a program's data sets to remote clients; a program
	/// inherits it to name its own. Nothing in this layer hosts it.
	/// </summary>
	public class RemoteDataService : MarshalByRefObject
	{
	}

	/// <summary>
	/// A consumer bound to a C1DataTable (added with C1DataTable.AddSource) that hears of the
	/// table's row changes. The base does nothing.
	/// </summary>
	public abstract class BaseDataTableSource
	{
		/// <summary>Called before a new row is added to the table.</summary>
		internal virtual void OnPreAddNew(C1DataTable table) {}
		internal virtual void NotifyAddNew() {}
		internal virtual void UpdateRowCount() {}
		internal virtual void OnPostAddNew(C1DataRow row, C1DataRow parentRow) {}
		internal virtual void OnPreFieldChanged(C1DataRow row, int fieldNo, ref object val) {}
		internal virtual void OnPostFieldChanged(C1DataRow row, int fieldNo, object val, object oldVal) {}
		internal virtual void OnAfterChanges(C1DataRow row) {}
		internal virtual void OnPreBeginEdit(C1DataRow row) {}
		internal virtual void OnPostBeginEdit(C1DataRow row) {}
		internal virtual void OnPreEndEdit(C1DataRow row, bool modified) {}
		internal virtual void OnPostEndEdit(C1DataRow row, bool modified) {}
		internal virtual void OnPreCancelEdit(C1DataRow row) {}
		internal virtual void OnPostCancelEdit(C1DataRow row) {}
		internal virtual void OnPreEndAddNew(C1DataRow row) {}
		internal virtual void OnPostEndAddNew(C1DataRow row) {}
		internal virtual void OnPreFirstChange(C1DataRow row) {}
		internal virtual void OnPostFirstChange(C1DataRow row) {}
		internal virtual void OnPreDelete(C1DataRow row) {}
		internal virtual void OnPostDelete(C1DataRow row, object[] values) {}
		internal virtual void OnGetChildRows(C1DataRow row, ref ArrayList list, string relationName) {}

		internal virtual C1DataRow OnGetParentRow(C1DataRow row, string relationName)
		{
			return null;
		}
	}
}
