using System;
using System.Data;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Globalization;

using App.Data;
using App.Data.SchemaObjects;

using DataTable = System.Data.DataTable;

namespace App.Data
{
	/// <summary>
	///		An object type that represents a table of data. Provides basic data manipulating 
	///		functions for applications (sorting, stuffing values, etc.)
	/// </summary>
	public class C1DataTable: IListSource
	{
		//fields
		//----------------------------------------
		Rowset rowset;
		C1DataRowCollection rows;
		DataFieldCollection fields;

		ArrayList sources = new ArrayList();
		CultureInfo locale;
		bool caseSensitive;
		PropertyCollection extendedProperties = new PropertyCollection();

		BaseLogic logic;	//basic logic to do programmatic editing operations

		//functions
		//----------------------------------------
		/// <summary>
		/// Constructor.
		/// </summary>
		internal C1DataTable(Rowset intRowset)
		{
			rowset = intRowset;
			rows = new C1DataRowCollection(intRowset);
			fields = new DataFieldCollection(intRowset);
		}

		// interface function
		//----------------------------------------
		public bool ContainsListCollection
		{
			get
			{
				// We do not tell the control anything but just plain rowset object.
				return false;
			}
		}

		/// <summary>
		/// Gets the list of item objects this IListSource contains.
		/// </summary>
		public IList GetList()
		{
			// return the rowset list directly
			return rowset.Items;
		}

		//----------------------------------------
		/// <summary>
		///		Creates and adds a new row to the DataTable.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.AddNew", "Adds a new row to the data table.")]
		public C1DataRow AddNew()
		{
			// The new item is created in the rowset; callers get its user row.
			DataItem row = rowset.CreateNewItem();

			return row.UserRow;
		}

		/// <summary>
		///		Refresh all data in the data table.
		///		This method fetches all data from the underlying storage and stuffs them 
		///			into this data table.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.Refresh", "Refreshes field values in all data table rows and notifies data bound controls that the rows have changed.")]
		public void Refresh()
		{
			// do refreshing
			//-------------------------------------
			// reset everything
			rowset.RefreshRows();
		}

		/// <summary>
		///		If there are errors in any rows of this DataTable, returns an array 
		///		of C1DataRow objects that contain errors; otherwise, returns an empty array.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.GetErrors", "Gets an array of C1DataRow objects that contain errors.")]
		public C1DataRow[] GetErrors()
		{
			// check out errors
			if(rowset.ErrorItems == null)
				return new C1DataRow[0];

			// allocate enough room
			C1DataRow[] errors = new C1DataRow[rowset.ErrorItems.Count];
			for(int i = 0; i < rowset.ErrorItems.Count; i++)
				errors[i] = ((DataItem)rowset.ErrorItems[i]).UserRow;

			// done
			return errors;
		}

		/// <summary>
		///		Computes given string expression on the current rows that pass the filter criteria.
		///		Equivalent of SQL aggregate functions
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.Compute", "Computes an aggregation expression on the rows that satisfy a filter condition.")]
		public object Compute(string expression, Type type, string filter)
		{
			// basic logic
			//-------------------------
			AggregateExpression aggregate = new AggregateExpression(expression, type);
			AggregateEvaluator evaluator = new AggregateEvaluator(aggregate, rowset);
			evaluator.Prepare();

			// filter logic
			//-------------------------
			AggregateEvaluator filterEvaluator = null;
			// An empty filter skips the filter evaluator, so every row takes part in the
			// aggregate.
			if(!ExpressionUtil.IsEmpty(filter))
			{
				AggregateExpression filterExpression = new AggregateExpression(filter, typeof(bool));
				filterEvaluator = new AggregateEvaluator(filterExpression, rowset);
				filterEvaluator.Prepare();
			}

			// execute the command
			return evaluator.Compute(filterEvaluator);
		}

		/// <summary>
		///		Commits all the changes made to this table since it was filled with data or 
		///		the last time AcceptChanges or RejectChanges was called.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.AcceptChanges", "Commits all the changes made to the table since it was filled with data or the last time AcceptChanges or RejectChanges was called.")]
		public void AcceptChanges()
		{
			// check accept changes restriction
			//-------------------------------------
			if(!(rowset is SimpleTable2))
			{
				throw new InvalidDataOperationException(ErrorMessages.ChangesAllowedOnlyForDesignerObjects);
			}

			foreach(ChildRelation link in rowset.EditLinks)
			{
				if(link is ParentRelationNode)
				{
					throw new InvalidDataOperationException(ErrorMessages.ChangesAreNotAllowedIfChildsExist);
				}
			}

			// accept changes
			//--------------------------------
			rowset.AcceptEdits(true);

			// do the notification
			//--------------------------------
			// entity changed event
			C1DataSet dataSet = DataSet;
			// Listeners are notified only after the edits have been accepted.
			dataSet.SchemaDefComp.DataSet_AfterTablesAccept(dataSet.DiagramSession, dataSet.DataSetDef, this, null);
		}

		/// <summary>
		///		Rolls back all changes made to this table since it was filled with data or 
		///		the last time AcceptChanges or RejectChanges was called.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.RejectChanges", "Rolls back all changes made to the table since it was filled with data or the last time AcceptChanges or RejectChanges was called.")]
		public void RejectChanges()
		{
			// check reject changes restriction
			//-------------------------------------
			if(!(rowset is SimpleTable2))
			{
				throw new InvalidDataOperationException(ErrorMessages.RejectChangesAllowedOnlyForDesignerObjects);
			}

			foreach(ChildRelation link in rowset.EditLinks)
			{
				if(link is ParentRelationNode)
				{
					throw new InvalidDataOperationException(ErrorMessages.ChangesAreNotAllowedIfNotAllChildsCollapsed);
				}
			}

			// reject changes
			//--------------------------------
			rowset.RejectEdits(true);

			// notify entity changed event
			//--------------------------------
			// entity changed event
			C1DataSet dataSet = DataSet;
			dataSet.SchemaDefComp.DataSet_AfterTablesReject(dataSet.DiagramSession, dataSet.DataSetDef, this, null);
		}

		/// <summary>
		///		add a control to current circumstance
		/// </summary>
		internal void AddSource(BaseDataTableSource source)
		{
			// Adding the same source twice has no effect.
			if(sources.IndexOf(source) == -1)
				sources.Add(source);
		}

		/// <summary>
		///		Remove a control from current circumstance
		/// </summary>
		internal void RemoveSource(BaseDataTableSource source)
		{
			if(sources.IndexOf(source) != -1)
				sources.Remove(source);
		}

		/// <summary>
		///		for internal use
		/// </summary>
		internal void NotifyPreAddNew()
		{
			// do spreading pre-add-new
			foreach(BaseDataTableSource control in sources)
			{
				// Bound sources hear of the add before the editing logic does.
				control.OnPreAddNew(this);
			}

			// notify the editing logic
			if(logic != null)
			{
				logic.OnPreAddNew(this);
			}
		}

		//properties
		//------------------------------------------------------
		/// <summary>
		///		The underlying data set.
		///		This returns the data set to which this data table belongs.  If the table does not 
		///		yet belong to any data set, this property returns null .
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.DataSet", "Gets the data set this data table belongs to.")]
		public C1DataSet DataSet
		{
			get
			{
				// Depends on the rowset having a session.
				return rowset.Session.DataSet;
			}
		}

		[C1.Util.Localization.R("C1DataTable.SchemaTable", "Gets a Table or TableView schema object representing the schema of this data table.")]
		public BaseTable SchemaTable
		{
			get
			{
				return rowset.Entity;
			}
		}

		/// <summary>
		///		Returns the name of the DataTable .
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.Name", "Gets the name of the data table.")]
		public string Name
		{
			get
			{
				return rowset.Entity.Name;
			}
		}
		
		/// <summary>
		///		Gets a collection of single row data items this data table contains.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.Rows", "Gets the collection of rows belonging to this data table.")]
		public C1DataRowCollection Rows
		{
			get
			{
				return rows;
			}
		}

		/// <summary>
		///		Gets a collection of the data fields this data table contains.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.Fields", "Returns the collection of fields in the data table.")]
		public DataFieldCollection Fields
		{
			get
			{
				return fields;
			}
		}

		/// <summary>
		///		Gets the collection of extended properties of this data table.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.ExtendedProperties", "Gets a collection of custom user information associated with the data table.")]
		public PropertyCollection ExtendedProperties
		{
			get
			{
				return extendedProperties;
			}
		}

		/// <summary>
		///		Gets or sets the culture information used by comparisons within this data table.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.Locale", "Determines the locale information used in string comparisons within the data table.")]
		public CultureInfo Locale
		{
			get
			{
				return locale;
			}
			set
			{
				locale = value;
			}
		}

		/// <summary>
		///		Gets or sets a value indicating whether string comparisons within the data table are case-sensitive.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.CaseSensitive", "Determines whether string comparisons within the data table are case-sensitive.")]
		public bool CaseSensitive
		{
			get
			{
				return caseSensitive;
			}
			set
			{
				caseSensitive = value;
			}
		}

		/// <summary>
		///		Gets a value indicating whether there are errors in any of the rows in any 
		///		of the tables of this data table.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.HasErrors", "Gets a value indicating whether there are errors in any of the rows of this data table.")]
		public bool HasErrors
		{
			get
			{
				return rowset.ErrorItems != null && rowset.ErrorItems.Count != 0;
			}
		}

		/// <summary>
		///		Gets an array of fields that function as the primary key for this data table.
		/// </summary>
		[C1.Util.Localization.R("C1DataTable.PrimaryKey", "Gets an array of fields that function as primary key of this data table.")]
		public DataField[] PrimaryKey
		{
			get
			{
				// Returns the rowset's key columns (its ColumnArray); an empty array when they are not
				// prepared yet.
				FieldDefinition[] keyColumns = rowset.ColumnArray;
				if(keyColumns == null)
					return new DataField[0];

				DataField[] keyFields = new DataField[keyColumns.Length];
				for(int i = 0; i < keyColumns.Length; i++)
				{
					FieldDefinition temp = keyColumns[i];
					keyFields[i] = temp.Field;
				}

				return keyFields;
			}
		}

		/// <summary>
		///		For standard data table, return its backgound DataTable object
		///		to be used in DataGrid binding
		/// </summary>
		public DataTable StorageDataTable
		{
			get
			{
				// not simple rowset, no table object
				if(!(rowset.Entity is SimpleTable))
					return null;

				// done
				return rowset.Storage;
			}
		}

		/// <summary>
		///		Provides access to the underlying working storage rowset.
		/// </summary>
		internal Rowset Rowset
		{
			get
			{
				return rowset;
			}
		}

		internal BaseLogic Logic
		{
			get
			{
				return logic;
			}
			set
			{
				logic = value;
			}
		}

		internal ArrayList Sources
		{
			get
			{
				return sources;
			}
		}
	}
}
