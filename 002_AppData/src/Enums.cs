using System;

namespace App.Data
{
	/// <summary>Where the value of an auto-incremented field is generated.</summary>
	public enum AutoIncrementEnum { None, Client, Server, ClientAndServer }

	/// <summary>Under what conditions the data of a data set definition is cached.</summary>
	public enum CacheModeEnum { NotCached, InWebForms, Always }

	/// <summary>The storage medium of cached data.</summary>
	public enum CacheStorageEnum { File, Memory }

	/// <summary>How a table's select command text is interpreted.</summary>
	public enum CommandTypeEnum { Text, StoredProcedure, TableDirect }

	/// <summary>How rows of a table view are fetched.</summary>
	public enum DataAccessModeEnum { Static, Normal, VirtualAutomatic, VirtualUnlimited }

	/// <summary>The source of a table's data.</summary>
	public enum DataModeEnum { Bound, SqlBased, Unbound }

	/// <summary>Which fields are set in the database update command.</summary>
	public enum FieldUpdateSetModeEnum { Auto, IfChanged }

	/// <summary>The action taken on child rows when a parent row changes or is deleted.</summary>
	public enum ReferentialIntegrityRuleEnum { None, Cascade, SetNull, SetDefault }

	/// <summary>The cardinality of a relation.</summary>
	public enum RelationCardinalityEnum { OneToMany, ManyToOne }

	/// <summary>How identifiers are quoted in generated SQL.</summary>
	public enum SqlQuoteEnum { None, Brackets, DoubleQuote, SingleQuote }

	/// <summary>The SQL dialect syntax.</summary>
	public enum SqlSyntaxEnum { SQL2 }

	/// <summary>Which field values locate the database record for update.</summary>
	public enum TableUpdateLocateModeEnum { PrimaryKey, PrimaryKeyAndChangedFields, AllFields }

	/// <summary>How rows are refreshed after the database is updated.</summary>
	public enum TableUpdateRefreshModeEnum { Never, IfPossible, Always }

	/// <summary>A yes/no setting that can also take the default of its owner.</summary>
	public enum YesNoDefaultEnum { Default, Yes, No }

	/// <summary>The state of a row (the values of System.Data.DataRowState).</summary>
	public enum DataRowStateEnum { Detached = 1, Unchanged = 2, Added = 4, Deleted = 8, Modified = 16 }

	/// <summary>A version of a row (the values of System.Data.DataRowVersion).</summary>
	public enum DataRowVersionEnum { Original = 256, Current = 512, Proposed = 1024, Default = 1536 }

	/// <summary>How list change notices are raised to bound controls.</summary>
	[Flags]
	public enum ListChangedFlags { None = 0, AdoNet = 1, NotifyAddNewTwice = 2, NotifyEndEdit = 4 }

	/// <summary>The data provider of a connection.</summary>
	public enum ConnectionType { None, OleDb, SqlClient, Custom }

	/// <summary>An operation on the rows of a table.</summary>
	public enum OperationEnum { AddNew, Delete, Modify }

	/// <summary>The status returned by data set event handlers.</summary>
	public enum DataSetEventStatusEnum { Continue, ErrorsOccured }

	/// <summary>The status returned by row event handlers.</summary>
	public enum RowEventStatusEnum { Continue, SkipCurrentRow, SkipAllRemainingRows, ErrorsOccurred }

	/// <summary>The status of generated SQL.</summary>
	public enum SqlResultStatusEnum { Continue, Skip, ErrorsOccurred }

	/// <summary>How an action is executed.</summary>
	[Flags]
	internal enum ActionFlags { None = 0, Deferred = 1 }

	/// <summary>
	/// The phase in which a notification runs: the three propagation phases Prepare, Check
	/// and Perform (which Rowset names Filter, Sort and Search), then Update and Commit.
	/// </summary>
	internal enum ActionPhase
	{
		All, Prepare, Check, Perform, Update, Commit,
		Filter = Prepare, Sort = Check, Search = Perform
	}

	/// <summary>Where a change to a row comes from.</summary>
	internal enum ChangeSource { None, Row, Related }

	/// <summary>Whether a data cache is taking part in an update of the database.</summary>
	internal enum UpdateMode { None, Update }
}
