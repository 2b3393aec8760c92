/*
 * Adapts ADO.NET storage for rowsets. The storage table creates StorageRow rows, which carry the
 * rowset's storage index and a secondary number. A DataRelation subclass keeps its schema
 * relation. SimpleTable2 is a rowset over one table with an optional primary key. When bound, it
 * sets the storage primary key and subscribes to row events, which pass deletes and outside
 * changes on to the session. It resolves key values to storage indices through that key.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	internal class StorageDataTable : System.Data.DataTable
	{
        private Rowset m_relatedRowset;

		internal StorageDataTable(string name, Rowset rowset) : base(name)
		{
            m_relatedRowset = rowset;
            // The table locale follows the rowset's culture, which governs the DataTable's string
            // comparison. The parameterless constructor uses the invariant culture instead.
            Locale = m_relatedRowset.Culture;
		}

		internal StorageDataTable()
		{
			Locale = System.Globalization.CultureInfo.InvariantCulture;
		}	

		/// <summary>
		/// Together with NewRowFromBuilder, this makes every row the table creates a StorageRow.
		/// </summary>
		protected override System.Type GetRowType()
		{
			return typeof(StorageRow);
		}

		protected override System.Data.DataRow NewRowFromBuilder(System.Data.DataRowBuilder builder)
		{
            return new StorageRow(builder);
		}

        internal Rowset Rowset
        {
            get {return m_relatedRowset;}
            set {m_relatedRowset =value;}
        }
	}

	internal class StorageRow : System.Data.DataRow
	{
        /// <summary>
        /// Both numbers stay at -1 until assigned.
        /// </summary>
        private int m_no = -1;
        private int m_version = -1;

		internal StorageRow(System.Data.DataRowBuilder rb) : base(rb)
		{
		}

        internal int StorageIndex
        {
            get { return m_no; }
            set { m_no = value; }
        }

        internal int SecondaryIndex
        {
            get { return m_version; }
            set { m_version = value; }
        }

		internal bool IsLive
		{
			get {return RowState!=DataRowState.Deleted && RowState!=DataRowState.Detached;}
		}
	}

	internal class SchemaDataRelation : System.Data.DataRelation
	{
        private SchemaObjects.SimpleRelation m_relation;

        internal SchemaDataRelation(SchemaObjects.SimpleRelation rel, string relationName, System.Data.DataColumn[] parentColumns, System.Data.DataColumn[] childColumn, bool createConstraints)
            : base(relationName, parentColumns, childColumn, createConstraints)
        {
            m_relation = rel;
        }

        internal SchemaObjects.SimpleRelation SchemaRelation
		{
			get { return m_relation; }
		}
	}

	internal class SimpleTable2 : Rowset 
	{
		ColumnField[] m_pkFieldRefs;

        /// <summary>
        /// Handles both RowDeleted and RowChanged. A delete is passed to the current thread's event
        /// sink, if there is one. A Change raised while the session has a current row, but for a
        /// different row, is reported as an ItemChanged for the whole list, using index -1.
        /// </summary>
        private void OnRowChanged(object sender, System.Data.DataRowChangeEventArgs e)
        {
            if (e.Action == DataRowAction.Delete)
            {
                RowEventSink sink = session.GetCurrentThreadContext();
                if (sink != null)
                    sink.NotifyRowDeleted(this);
            }
            else if (e.Action == DataRowAction.Change && session.CurrentRow != null && e.Row != session.CurrentRow)
            {
                session.NotifyChanged(this, ListChangedType.ItemChanged, -1, ChangeSource.Row, null, null, null, null);
            }
        }

        internal SimpleTable2(string name, SchemaObjects.Table entity)  : base(name, entity) 
        {
        }

		/// <summary>
		/// Explicitly connects underlying storage fields to the view
		/// </summary>
		internal FieldDefinition AddField(TableField tableField)
		{
		  // The field is numbered with the column count taken before it is added, and a matching
		  // reference column of the same name and type is created.
		  ColumnField field = new ColumnField(tableField, Columns.Count);
		  Columns.AddColumn(field);
		  AddRefColumn(field.Name, field.DataType);
		  return field;
		}

		/// <summary>
		/// Null or an empty array both mean the table has no key.
		/// </summary>
		internal void SetKeyColumns(ColumnField[] keyColumns)
		{
			if (keyColumns == null || keyColumns.Length == 0)
				m_pkFieldRefs = null;
			else
				m_pkFieldRefs = keyColumns;
		}

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public override Rowset StorageRowset
        {
            get { return this; }
        }

		/// <summary>
		/// After the base binding, the key fields are mapped by column name to storage columns that
		/// form the primary key. The row handlers are attached on every Bind.
		/// </summary>
		internal override void Bind(RowsetSession session, System.Data.DataSet dataSet)
		{
			base.Bind(session, dataSet);

			if (m_pkFieldRefs != null)
			{
				System.Data.DataColumn[] c = new DataColumn[m_pkFieldRefs.Length];
				for (int i=0; i<m_pkFieldRefs.Length; i++)
					c[i]=this.Storage.Columns[m_pkFieldRefs[i].ColumnName];
				Storage.PrimaryKey = c;
			}
			storage.RowDeleted += new System.Data.DataRowChangeEventHandler(OnRowChanged);
			storage.RowChanged += new System.Data.DataRowChangeEventHandler(OnRowChanged);
		}

        internal override DataItem WrapRow(StorageRow row)
        {
            C1DataRow udr = rowPrototype.Clone();
            SimpleTableRow item = new SimpleTableRow(this, row, udr);
            udr.ItemHandle = item;
            Items.Add(item);
            return item;
        }

        internal override void RemoveStorageAt(int Index)
        {
            Items.RemoveAt(Index);
        }

        /// <summary>
        /// Copies the key fields into the column array once. Without a key it stays unset.
        /// </summary>
        internal override void PrepareRows()
        {
            if (m_pkFieldRefs == null || columnArray != null)
                return;
            columnArray = new FieldDefinition[m_pkFieldRefs.Length];
            Array.Copy(m_pkFieldRefs, columnArray, m_pkFieldRefs.Length);
        }

		/// <summary>
		/// Returns -1 when there is no key, when the number of values differs from the key length,
		/// when no row matches, or when the match is deleted or detached. Otherwise returns the
		/// row's storage index.
		/// </summary>
		internal override int FindRowIndex(object[] keyValues)
		{
			if (m_pkFieldRefs==null || keyValues.Length!=m_pkFieldRefs.Length)
				return -1;

			StorageRow row=Storage.Rows.Find(keyValues) as StorageRow;
            if (row == null)
                return -1;

            if (!row.IsLive)
                return -1;

            return row.StorageIndex;
		}
    }
}
