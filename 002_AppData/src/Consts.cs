/*
 * Holds the static strings and integer codes that the schema designer uses, and turns schema-check
 * results into readable text. The label, prompt, tooltip and message strings are built once by
 * T.Translate when the class is first used. The private messages array lines up by position with
 * CheckCodes.MessageCodes. GetMessageText scans that code list to find an index into messages.
 * FormatWarning reads a code and its argument from a SchemaChecker at the same index and fills in
 * the format string it finds. GetObjectTypeName and GetObjectName give display text for schema
 * objects, and MapSchemaKind sorts check codes into SchemaKind values.
 */
namespace App.Data
{
	using System;
	using System.Globalization;
	using System.Reflection;
	using App.Data.SchemaObjects;
	using T = C1.Util.Localization.T;

	/// <summary>
	/// Every member is static, so the public constructor only creates an empty instance that
	/// carries no state of its own.
	/// </summary>
	public class Consts
	{
		/// <summary>
		/// Returns the messages array itself, not a copy, so it is the same table that
		/// GetMessageText indexes; an entry changed through this property changes the text returned
		/// for every later lookup of that code.
		/// </summary>
		internal static string[] VerificationMessages
		{
			get{ return messages; }
		}

		/// <summary>
		/// Returns the type label for a schema object by testing the types in the order written,
		/// and the first test that matches wins. If one of these types derived from a type tested
		/// later, the earlier label would be returned, so moving a test changes the result for such
		/// objects.
		/// </summary>
		internal static string GetObjectTypeName(object obj)
		{
			if(obj is DbTable)
				return TableLabel;
			if(obj is CompositeTable)
				return CompositeTableTypeName;
			if(obj is TableField)
				return FieldTypeName;
			if(obj is Relation)
				return RelationTypeName;
			if(obj is Diagram)
				return DataSetTypeName;
			if(obj is Connection)
				return ConnectionTypeName;
			if(obj is Schema)
				return SchemaTypeName;
			if(obj is TableView)
				return TableViewTypeName;
			if(obj is CompositeDefView)
				return CompositeDefViewTypeName;
			if(obj is TableViewField)
				return TableViewFieldTypeName;
			if(obj is ViewRelation)
				return ViewRelationTypeName;
			if(obj is CompositeDefRelation)
				return CompositeDefRelationTypeName;
			// Reached for null, which matches no is test, and for any type not listed above.
			return T.Translate("Unknown");
		}

		/// <summary>
		/// Finds a display name in a fixed order: a fixed message for null, the SimpleTablesName
		/// text for a Schema, and otherwise the value of a public property called Name found by
		/// reflection. An object without such a property gets the Untitled text, while one whose
		/// Name is null gets an empty string, so these two cases give different results.
		/// </summary>
		internal static string GetObjectName(object obj)
		{
			if(obj == null)
				return T.Translate("No object specified");
			// Schema is tested before the reflection lookup, so a Schema gets the SimpleTablesName
			// text whatever Name property it may have.
			if(obj is Schema)
				return SimpleTablesName;
			// The lookup uses the object's runtime type, so a Name property declared on a derived
			// class is found even when the caller holds the object as a base type.
			PropertyInfo nameProperty = obj.GetType().GetProperty("Name");
			if(nameProperty != null)
			{
				// The empty object array is the index argument list, which suits a Name property
				// that takes no indexer parameters.
				object name = nameProperty.GetValue(obj, new object[0]);
				// Any property type is turned into text with ToString; for example, an int Name
				// holding 5 gives "5".
				if(name != null)
					return name.ToString();
				return "";
			}
			return T.Translate("Untitled");
		}

		/// <summary>
		/// Does a linear search of CheckCodes.MessageCodes and uses the position where the code is
		/// found as the index into VerificationMessages. The two arrays must therefore keep the
		/// same order, and messages needs an entry at every position that MessageCodes has. If a
		/// code appears twice, the first position wins. An unknown code returns an empty string,
		/// which FormatWarning then formats into empty text.
		/// </summary>
		private static string GetMessageText(int code)
		{
			for(int i = 0; i < CheckCodes.MessageCodes.Length; i++)
			{
				if(CheckCodes.MessageCodes[i] == code)
					return VerificationMessages[i];
			}
			return "";
		}

		/// <summary>
		/// Exact matches are checked before the range test, so codes equal to one of the listed
		/// values are mapped first even if they are at or above FirstWarningCode. Any other
		/// code at or above that start maps to SchemaKind2, and everything below falls to
		/// SchemaKind1.
		/// </summary>
		internal static int MapSchemaKind(int code)
		{
			if(code == CheckCodes.VerifyingCode)
				return SchemaKind0;
			if(code == CheckCodes.TotalsCode)
				return SchemaKind7;
			if(code == CheckCodes.TableHeadingCode)
				return SchemaKind3;
			if(code == CheckCodes.DataSetHeadingCode)
				return SchemaKind4;
			if(code == CheckCodes.RelationHeadingCode)
				return SchemaKind5;
			if(code == CheckCodes.ConnectionHeadingCode)
				return SchemaKind6;
			if(code >= CheckCodes.FirstWarningCode)
				return SchemaKind2;
			return SchemaKind1;
		}

		/// <summary>
		/// Builds the text for one entry of a checker's results. The code at the given index picks
		/// a format string through GetMessageText, and the argument at the same index fills that
		/// format using the current UI culture.
		/// </summary>
		internal static string FormatWarning(SchemaChecker checker, int index)
		{
			// The cast expects each Codes entry to hold an int value.
			int code = (int)checker.Codes[index];
			string format = GetMessageText(code);
			// Arguments is read at the same index as Codes, so the two lists must stay aligned
			// entry for entry.
			object arg = checker.Arguments[index];
			// An array argument carries two values for formats that use both {0} and {1}. Only its
			// first two elements are passed, so the array must be an object[] with at least two
			// elements, and any extra elements are ignored. For example, {3, 1} with "Total {0}
			// error(s), {1} warning(s)" gives "Total 3 error(s), 1 warning(s)".
			if(arg != null && arg.GetType().IsArray)
			{
				object[] args = (object[])arg;
				return string.Format(CultureInfo.CurrentUICulture, format, args[0], args[1]);
			}
			// A single argument fills {0}; a null argument formats as empty text, and a format
			// with no placeholder leaves the argument unused.
			return string.Format(CultureInfo.CurrentUICulture, format, arg);
		}

		/// <summary>
		/// Consecutive integer codes 0 through 39, each equal to its own number. They are static
		/// readonly rather than const, so callers read the value from the field at run time instead
		/// of having it compiled into their own code.
		/// </summary>
		internal static readonly int ValidationCode0 = 0;
		internal static readonly int ValidationCode1 = 1;
		internal static readonly int ValidationCode2 = 2;
		internal static readonly int ValidationCode3 = 3;
		internal static readonly int ValidationCode4 = 4;
		internal static readonly int ValidationCode5 = 5;
		internal static readonly int ValidationCode6 = 6;
		internal static readonly int ValidationCode7 = 7;
		internal static readonly int ValidationCode8 = 8;
		internal static readonly int ValidationCode9 = 9;
		internal static readonly int ValidationCode10 = 10;
		internal static readonly int ValidationCode11 = 11;
		internal static readonly int ValidationCode12 = 12;
		internal static readonly int ValidationCode13 = 13;
		internal static readonly int ValidationCode14 = 14;
		internal static readonly int ValidationCode15 = 15;
		internal static readonly int ValidationCode16 = 16;
		internal static readonly int ValidationCode17 = 17;
		internal static readonly int ValidationCode18 = 18;
		internal static readonly int ValidationCode19 = 19;
		internal static readonly int ValidationCode20 = 20;
		internal static readonly int ValidationCode21 = 21;
		internal static readonly int ValidationCode22 = 22;
		internal static readonly int ValidationCode23 = 23;
		internal static readonly int ValidationCode24 = 24;
		internal static readonly int ValidationCode25 = 25;
		internal static readonly int ValidationCode26 = 26;
		internal static readonly int ValidationCode27 = 27;
		internal static readonly int ValidationCode28 = 28;
		internal static readonly int ValidationCode29 = 29;
		internal static readonly int ValidationCode30 = 30;
		internal static readonly int ValidationCode31 = 31;
		internal static readonly int ValidationCode32 = 32;
		internal static readonly int ValidationCode33 = 33;
		internal static readonly int ValidationCode34 = 34;
		internal static readonly int ValidationCode35 = 35;
		internal static readonly int ValidationCode36 = 36;
		internal static readonly int ValidationCode37 = 37;
		internal static readonly int ValidationCode38 = 38;
		internal static readonly int ValidationCode39 = 39;

		/// <summary>
		/// Kind values 0 through 10, of which MapSchemaKind hands out a subset according to the
		/// check code it is given.
		/// </summary>
		internal static readonly int SchemaKind0 = 0;
		internal static readonly int SchemaKind1 = 1;
		internal static readonly int SchemaKind2 = 2;
		internal static readonly int SchemaKind3 = 3;
		internal static readonly int SchemaKind4 = 4;
		internal static readonly int SchemaKind5 = 5;
		internal static readonly int SchemaKind6 = 6;
		internal static readonly int SchemaKind7 = 7;
		internal static readonly int SchemaKind8 = 8;
		internal static readonly int SchemaKind9 = 9;
		internal static readonly int SchemaKind10 = 10;

		/// <summary>
		/// Static initializers run in the order written when the class is first used. Each string
		/// here is computed once at that moment and kept for the life of the process, so any later
		/// change in what T.Translate would return is not seen in these fields.
		/// </summary>
		internal static readonly string DesignerTitle = T.Translate("VelteNor DataObjects Schema Designer");
		internal static readonly string ProductTitle = T.Translate("VelteNor DataObjects for .NET");
		internal static readonly string SchemaDesignerName = T.Translate("Schema Designer");
		internal static readonly string ErrorCaption = T.Translate("Error");
		internal static readonly string UntitledName = T.Translate("Untitled");
		internal static readonly string TablesGroupName = T.Translate("Tables");
		internal static readonly string TableTypeName = T.Translate("Table");
		internal static readonly string RelationsGroupName = T.Translate("Relations");
		internal static readonly string RelationTypeName = T.Translate("Relation");
		internal static readonly string DbTablesGroupName = T.Translate("DB Tables");
		internal static readonly string DbTableTypeName = T.Translate("DB Table");
		internal static readonly string DataSetsGroupName = T.Translate("DataSets");
		internal static readonly string DataSetTypeName = T.Translate("DataSet");
		internal static readonly string CompositeTablesGroupName = T.Translate("Composite Tables");
		internal static readonly string CompositeTableTypeName = T.Translate("Composite Table");
		internal static readonly string CompositeTableLabel = T.Translate("CompositeTable");
		internal static readonly string SimpleTablesName = T.Translate("Simple Tables");
		internal static readonly string TableLabel = T.Translate("Table");
		internal static readonly string FieldTypeName = T.Translate("Field");
		internal static readonly string TableFieldTypeName = T.Translate("TableField");
		internal static readonly string CompositeTableFieldName = T.Translate("CompositeTableField");
		internal static readonly string FieldLabel = T.Translate("Field");
		internal static readonly string ConnectionsGroupName = T.Translate("Connections");
		internal static readonly string ConnectionTypeName = T.Translate("Connection");
		internal static readonly string ViewLabel = T.Translate("View");
		internal static readonly string ViewsGroupName = T.Translate("Views");
		internal static readonly string AliasLabel = T.Translate("Alias");
		internal static readonly string AliasesGroupName = T.Translate("Aliases");
		internal static readonly string SchemaTypeName = T.Translate("Schema");
		internal static readonly string ViewRelationTypeName = T.Translate("ViewRelation");
		internal static readonly string CompositeDefRelationTypeName = T.Translate("CompositeDefRelation");
		internal static readonly string ViewRelationsTitle = T.Translate("View relations");
		internal static readonly string ConstraintsTitle = T.Translate("Constraints");
		internal static readonly string CalculationsTitle = T.Translate("Calculations");
		internal static readonly string JoinConditionsTitle = T.Translate("Join Conditions");
		internal static readonly string CollectionTitle = T.Translate("Collection");
		internal static readonly string TableViewTypeName = T.Translate("Table view");
		internal static readonly string CompositeDefViewTypeName = T.Translate("CompositeDefView");
		internal static readonly string TableViewFieldTypeName = T.Translate("Table view field");
		internal static readonly string DeleteTableViewFieldsPrompt = T.Translate("Existing TableView fields will be deleted. Continue?");
		internal static readonly string DeleteTableFieldsPrompt = T.Translate("Existing Table fields will be deleted. Continue?");
		/// <summary>
		/// Takes two format arguments; a call that supplies only one throws FormatException when
		/// the format reaches {1}.
		/// </summary>
		internal static readonly string RenameFailedMessage = T.Translate("Could not rename {0} {1}. Make sure the new name is unique.");
		/// <summary>
		/// Takes a single argument, unlike RenameFailedMessage, so the two cannot be swapped
		/// without changing the call's argument list.
		/// </summary>
		internal static readonly string RenameTableFieldFailedMessage = T.Translate("Could not rename table field {0}. Make sure the new name is unique.");
		internal static readonly string NoConnectionFieldsError = T.Translate("Could not retrieve fields. Connection property not specified.");
		internal static readonly string NoSelectCommandError = T.Translate("Could not retrieve fields. SelectCommandText property not specified.");
		internal static readonly string NoDbTableNameError = T.Translate("Could not retrieve fields. DbTableName property not specified.");
		internal static readonly string RetrieveFieldsError = T.Translate("Could not retrieve fields. Check Connection, DbTableName and SelectCommandText properties.");
		internal static readonly string TablePropertyMissingError = T.Translate("Table property is not specified.");
		/// <summary>
		/// {0} receives the extra error detail; SaveSchemaErrorMessage below has the same
		/// one-argument shape.
		/// </summary>
		internal static readonly string LoadSchemaErrorMessage = T.Translate("Error loading schema from file. Additional information: {0}");
		internal static readonly string SaveSchemaErrorMessage = T.Translate("Error saving schema to file. Additional information: {0}");
		/// <summary>
		/// Takes one argument in {0} for the name placed in the question.
		/// </summary>
		internal static readonly string SaveChangesPrompt = T.Translate("Do you want to save changes to {0}?");
		internal static readonly string ConnectionStringMissingError = T.Translate("Connection string is not specified");
		internal static readonly string DbConnectionError = T.Translate("Database connection error. Check connection string, user name and password.");
		internal static readonly string NoDbTablesError = T.Translate("Database contains no tables for this user.");
		/// <summary>
		/// Each of these delete warnings takes the name of the object in {0}; DeleteFieldsWarning
		/// below takes no argument at all.
		/// </summary>
		internal static readonly string DeleteTableWarning = T.Translate("Table {0} is used in other schema objects. Some properties will be set to null and some objects will be removed. Do you want to delete the table?");
		internal static readonly string DeleteFieldWarning = T.Translate("Field {0} is used in one or more relations. Some properties will be set to null and some objects will be removed. Do you want to delete the field?");
		internal static readonly string DeleteRelationWarning = T.Translate("Relation {0} is used in other schema objects. Some properties will be set to null and some objects will be removed. Do you want to delete the relation?");
		internal static readonly string DeleteConnectionWarning = T.Translate("Connection {0} is used in other schema objects. Some properties will be set to null and some objects will be removed. Do you want to delete the connection?");
		internal static readonly string DeleteFieldsWarning = T.Translate("One or more existing table fields are used in other schema objects. Some properties will be set to null and some objects will be removed. Do you want to proceed?");
		/// <summary>
		/// Takes two arguments, like RenameFailedMessage, while DeleteObjectsPrompt below takes
		/// only a count in {0}.
		/// </summary>
		internal static readonly string DeleteObjectPrompt = T.Translate("Do you want to delete {0} {1}?");
		internal static readonly string DeleteObjectsPrompt = T.Translate("Do you want to delete {0} objects(s)?");
		internal static readonly string RetrieveFieldsPrompt = T.Translate("Do you want to retrieve fields? All existing fields will be deleted.");
		/// <summary>
		/// The leading space lets the suffix be joined straight onto a name without adding a
		/// separator; SqlSuffix below is built the same way.
		/// </summary>
		internal static readonly string InvertedSuffix = T.Translate(" (inverted)");
		internal static readonly string ClearBeforeImportPrompt = T.Translate("Clear schema before import?");
		internal static readonly string VerificationFailedPrompt = T.Translate("Schema verification failed. Using this schema may cause errors. Save anyway?");
		internal static readonly string NoTablesToImportMessage = T.Translate("No selected tables to import. Please select tables you want to import to schema.");
		internal static readonly string DataLinkOpenMessage = T.Translate("Connection String Builder (Data Link Properties dialog) already open.");
		internal static readonly string HelpFileNotFoundMessage = T.Translate("Cannot find the help file. C1DataObjects may not be correctly installed.");
		internal static readonly string HelpRegistryErrorMessage = T.Translate("Could not find information about help file in registry. Check that C1DataObjects is correctly installed.");
		/// <summary>
		/// Not passed through T.Translate, so it stays the same in every culture. It starts with a
		/// backslash, which makes it a fragment meant to follow a folder path rather than a full
		/// path.
		/// </summary>
		internal static readonly string HelpFilePath = "\\Help\\C1DataObjectsNet.chm";
		internal static readonly string NoCategoryCheckedMessage = T.Translate("You need to check at least one category of objects for import to proceed.");
		internal static readonly string NextPageHint = T.Translate("Press Next if you have selected all necessary tables and fields. Press Cancel to exit.");
		internal static readonly string FinishPageHint = T.Translate("Press Finish to add selected tables and fields to the schema. Press Cancel to exit.");
		internal static readonly string SelectConnectionMessage = T.Translate("Please select connection object.");
		internal static readonly string ReportTitle = T.Translate("VelteNor Data(tm) Schema Designer report");
		internal static readonly string OperationAbortedMessage = T.Translate("Operation aborted.");
		internal static readonly string CustomConnectionNotSupported = T.Translate("Connecting to database is not supported for ConnectionType=Custom.");
		internal static readonly string CustomImportNotSupported = T.Translate("Database structure import is not supported for ConnectionType=Custom.");
		internal static readonly string CustomDataLinkNotSupported = T.Translate("Data Link dialog is not supported for ConnectionType=Custom. Type ConnectionString manually.");
		internal static readonly string SC_ERR_NO_CONN_TYPE = T.Translate("ConnectionType is not specified for the connection.");
		internal static readonly string LicenseMessage = T.Translate("VelteNor DataObjects for .NET is not licensed for design-time use on this computer.");
		internal static readonly string RetrieveFieldsCommand = T.Translate("Retrieve fields");
		internal static readonly string RetrieveAllFieldsCommand = T.Translate("Retrieve all fields");
		internal static readonly string AddAbsentFieldsCommand = T.Translate("Add absent fields");
		internal static readonly string FieldsEllipsisLabel = T.Translate("Fields...");
		internal static readonly string FieldsLabel = T.Translate("Fields");
		internal static readonly string RemoveCommand = T.Translate("Remove");
		internal static readonly string ModifiedLabel = T.Translate("Modified");
		internal static readonly string NextButtonText = T.Translate("Next >");
		internal static readonly string FinishButtonText = T.Translate("Finish");
		internal static readonly string UseNewConnectionStringText = T.Translate("Use new connection string");
		internal static readonly string EmptyLabel = T.Translate("Empty");
		internal static readonly string OutputLabel = T.Translate("Output");
		internal static readonly string NoneLabel = T.Translate("(None)");
		internal static readonly string SqlSuffix = T.Translate(" (SQL)");
		/// <summary>
		/// These keys are not passed through T.Translate, so they stay identical across cultures,
		/// unlike the display strings around them.
		/// </summary>
		internal static readonly string ShowMissingTablesKey = "ShowMissingTables";
		internal static readonly string ShowMissingFieldsKey = "ShowMissingFields";
		internal static readonly string ShowMissingRelationsKey = "ShowMissingRelations";
		/// <summary>
		/// The key text differs from the field name, so any code that matches the key as text must
		/// use ShowWarningForEmptyCommandText.
		/// </summary>
		internal static readonly string ShowEmptyCommandTextWarningKey = "ShowWarningForEmptyCommandText";
		internal static readonly string CheckColumnPropertiesKey = "CheckColumnProperties";
		internal static readonly string ExitDesignerTooltip = T.Translate("Exit schema designer");
		internal static readonly string SaveSchemaTooltip = T.Translate("Save the current schema");
		internal static readonly string ReadSchemaTooltip = T.Translate("Read schema from a file");
		internal static readonly string SaveSchemaAsTooltip = T.Translate("Save the schema with a new name");
		internal static readonly string OpenRecentSchemaTooltip = T.Translate("Open recently edited schema");
		internal static readonly string CutTooltip = T.Translate("Cuts the selection and moves it to the clipboard");
		internal static readonly string CopyTooltip = T.Translate("Copies the selection to the clipboard");
		internal static readonly string DeleteTooltip = T.Translate("Deletes the selected items");
		internal static readonly string PasteTooltip = T.Translate("Inserts the clipboard contents");
		internal static readonly string ToggleTablesWindowTooltip = T.Translate("Shows or hides the Tables window");
		internal static readonly string ToggleDataSetsWindowTooltip = T.Translate("Shows or hides the DataSets window");
		internal static readonly string ToggleRelationsWindowTooltip = T.Translate("Shows or hides the Relations window");
		internal static readonly string ToggleConnectionsWindowTooltip = T.Translate("Shows or hides the Connections window");
		internal static readonly string ToggleDbTablesWindowTooltip = T.Translate("Shows or hides the Database Tables window");
		internal static readonly string VerifySchemaTooltip = T.Translate("Verifies the schema");
		internal static readonly string ConnectToDatabaseTooltip = T.Translate("Connects to a database");
		internal static readonly string ClearSchemaTooltip = T.Translate("Removes all schema objects");
		internal static readonly string ImportStructureTooltip = T.Translate("Imports database structure");
		internal static readonly string ShowOptionsTooltip = T.Translate("Shows the Options dialog");
		internal static readonly string ImportObjectsTooltip = T.Translate("Imports database objects (tables, fields, relations) existing in the database and absent in the schema.");
		internal static readonly string FindDifferencesTooltip = T.Translate("Finds differences between schema and database structure that can result from changing the database and other reasons.");
		internal static readonly string CloseActiveWindowTooltip = T.Translate("Close active window");
		internal static readonly string CloseAllWindowsTooltip = T.Translate("Close all windows");
		internal static readonly string HelpTopicsTooltip = T.Translate("Help topics");
		internal static readonly string AboutTooltip = T.Translate("About VelteNor DataObjects");
		/// <summary>
		/// Label formats that take one {0} argument each; a value with no placeholder argument
		/// would throw FormatException when formatted.
		/// </summary>
		internal static readonly string ParentTableLabelFormat = T.Translate("Parent table: {0}");
		internal static readonly string ChildTableLabelFormat = T.Translate("Child table: {0}");
		internal static readonly string CardinalityLabelFormat = T.Translate("Cardinality: {0}");
		internal static readonly string TotalViewRelationsFormat = T.Translate("Total view relations: {0}");
		internal static readonly string TotalRelationsFormat = T.Translate("Total relations: {0}");
		internal static readonly string RelationHelpHint = T.Translate("To get additional information about a relation, select it in the context menu");
		internal static readonly string ParentTableViewLabelFormat = T.Translate("Parent table view: {0}");
		internal static readonly string ChildTableViewLabelFormat = T.Translate("Child table view: {0}");
		internal static readonly string SelectedLabel = T.Translate("Selected:");

		/// <summary>
		/// Message table indexed by position and matched to CheckCodes.MessageCodes through
		/// GetMessageText, so inserting, removing or reordering an entry shifts the text for every
		/// later code. Entries are grouped by object kind, each group led by a heading that takes
		/// {0}, with empty entries between groups. Identical texts such as "Empty expression: {0}"
		/// appear more than once because each position serves its own code. Entries that use {0}
		/// and {1} need the two-element array argument in FormatWarning.
		/// </summary>
		private static string[] messages = new string[]
		{
			T.Translate("Verifying..."),
			T.Translate("Table: {0}"),
			T.Translate("Table name not specified"),
			T.Translate("Bound table must have non-empty Connection and DbTableName"),
			T.Translate("SQL-based table must have non-empty Connection and empty DbTableName"),
			T.Translate("Unbound table must have empty Connection and empty DbTableName"),
			T.Translate("Invalid Constraint condition"),
			T.Translate("Invalid Constraint expression"),
			T.Translate("Not all CompositeDefView objects in the composite table are properly connected by relations (connectivity conditions are not satisfied)"),
			T.Translate("There are loops in the composite table diagram"),
			T.Translate("Some CompositeDefView objects have more than one parent"),
			T.Translate("CompositeDefView objects {0} and {1} with incoming 1-M relations are mutually unrelated"),
			T.Translate("Table property not specified for the following CompositeDefView: {0}"),
			T.Translate("Relation property not specified for the following CompositeDefRelation: {0}"),
			T.Translate("Name property is not specified for one or more TableViews in this DataSet"),
			T.Translate("Name property is not unique for CompositeDef {0}"),
			T.Translate("Name property is not specified for one or more CompositeDefRelation objects"),
			T.Translate("Name property is not unique for CompositeDefRelation {0}"),
			T.Translate("Table name {0} is not unique"),
			T.Translate("Table with empty PrimaryKey must be read-only"),
			T.Translate("CompositeDefView {0} is based on an unbound or SQL-based table. It must have DataMode=Bound to be used in a composite table."),
			T.Translate("CompositeDefView {0} is based on a table with empty PrimaryKey. It cannot be used in a composite table"),
			T.Translate("Empty expression: {0}"),
			T.Translate("SelectCommandText property can be used only with DataMode=SqlBased."),
			T.Translate("Composite table with AllowMultipleConnections=False cannot have tables belonging to different connections."),
			T.Translate("Relation {0} has field(s) on the parent side with ReadOnly=False. In order to be used as a 1-M relation in a composite table, it must have EnforceConstraints=True and UpdateCascadeRule=Cascade."),
			T.Translate("Table view {0}: If MemoryResident=True, the table view's ReadOnly and the underlying table's ReadOnly must be set to True."),
			"",
			T.Translate("DataSet: {0}"),
			T.Translate("DataSet name is not specified"),
			T.Translate("TableDef property not specified for the following TableView: {0}"),
			T.Translate("RelationDef property not specified for the following ViewRelation: {0}"),
			T.Translate("Name property is not specified for one or more TableView objects in this DataSet"),
			T.Translate("Name property is not unique for TableView {0}"),
			T.Translate("Name property is not specified for one or more ViewRelation objects in this DataSet"),
			T.Translate("Name property is not unique for ViewRelation {0}"),
			T.Translate("DataSet name is not unique"),
			T.Translate("Empty expression: {0}"),
			T.Translate("TableView {0} in virtual mode (see DataAccessMode property) cannot have empty PrimaryKey."),
			T.Translate("Table view {0}: If MemoryResident=True, the table view's ReadOnly and the underlying table's ReadOnly must be set to True."),
			T.Translate("TableView {0} in virtual mode (see DataAccessMode property) cannot be used in a cached dataset (CacheProperties.CacheMode other than InWebForms)."),
			T.Translate("TableView {0} with empty PrimaryKey cannot be used in a cached dataset (CacheProperties.CacheMode other than NotCached)."),
			"",
			T.Translate("Relation: {0}"),
			T.Translate("Relation name not specified"),
			T.Translate("Parent property value not specified"),
			T.Translate("Child property value not specified"),
			T.Translate("ParentTableView property value not specified"),
			T.Translate("ChildTableView property value not specified"),
			T.Translate("ParentField property not specified for join {0}"),
			T.Translate("ChildField property not specified for join {0}"),
			T.Translate("Relation name is not unique"),
			T.Translate("ParentField and ChildField types are not equal in join {0}."),
			T.Translate("Relation has the same parent/child fields as relation {0}. Remove one of the duplicate relations from the schema."),
			"",
			T.Translate("Connection: {0}"),
			T.Translate("Name not specified"),
			T.Translate("Connection name is not unique"),
			"",
			T.Translate("Warning(s) in table: {0}"),
			T.Translate("No fields"),
			"",
			T.Translate("Warning(s) in DataSet: {0}"),
			T.Translate("No TableViews specified"),
			"",
			T.Translate("Warning(s) in relation: {0}"),
			T.Translate("No join conditions specified"),
			"",
			T.Translate("Warning(s) in connection: {0}"),
			T.Translate("No connection string specified"),
			"",
			T.Translate("Total {0} error(s), {1} warning(s)")
		};

		/// <summary>
		/// Creates an instance with no state, since all data and helpers here are static.
		/// </summary>
		public Consts()
		{
		}
	}
}
