/*
 * Holds the user-facing texts and fixed component names of the express components as static
 * fields. Message and caption fields are looked up through C1Localizer.GetString once, when the
 * class is initialized, so later culture changes do not alter them. The component names below are
 * plain literals and are never localized.
 */
namespace C1.Data.Express
{
	using C1.Util.Localization;

	internal class ExpressStrings
	{
		/// <summary>
		/// The product name and the caption are looked up with the same key.
		/// </summary>
		internal static readonly string ProductName = C1Localizer.GetString("VelteNor DataExpress");
		internal static readonly string ProductCaption = C1Localizer.GetString("VelteNor DataExpress");

		/// <summary>
		/// Exception messages. C1ExpressField uses the invalid table name, invalid field name,
		/// invalid db table name, empty field name and non-unique field name messages in its
		/// DbTableName, DbFieldName and Name setters.
		/// </summary>
		internal static readonly string InvalidTableNameMessage = C1Localizer.GetString("Invalid table name");
		internal static readonly string TableNameNotUniqueMessage = C1Localizer.GetString("Table name is not unique");
		internal static readonly string FieldNameNotUniqueMessage = C1Localizer.GetString("Field name is not unique");
		internal static readonly string RelationNameNotUniqueMessage = C1Localizer.GetString("Relation name is not unique");
		internal static readonly string EmptyTableNameMessage = C1Localizer.GetString("Please specify non-empty table name");
		internal static readonly string EmptyFieldNameMessage = C1Localizer.GetString("Please specify non-empty field name");
		internal static readonly string InvalidFieldNameMessage = C1Localizer.GetString("Invalid field name");
		internal static readonly string InvalidDbTableNameMessage = C1Localizer.GetString("Invalid database table name");
		internal static readonly string TableNameMustBeUniqueMessage = C1Localizer.GetString("Please enter a unique name for this table");

		/// <summary>
		/// Further messages for table configuration, composite table membership and field deletion.
		/// </summary>
		internal static readonly string DbTableNameNotSpecifiedMessage = C1Localizer.GetString("DbTableName property not specified.");
		internal static readonly string TableFromOtherConnectionMessage = C1Localizer.GetString("C1ExpressTable belongs to a different C1ExpressConnection.");
		internal static readonly string TableNotInCompositeMessage = C1Localizer.GetString("Table does not belong to the composite table.");
		internal static readonly string TableAlreadyInCompositeMessage = C1Localizer.GetString("Selected table already exists in this composite table.");
		internal static readonly string PrimaryKeyDeleteNotAllowedMessage = C1Localizer.GetString("Deleting a PrimaryKey field is not allowed.");
		internal static readonly string EditTableTitle = C1Localizer.GetString("Edit table");

		/// <summary>
		/// Texts for internal errors, field retrieval prompts and data adapter requirements.
		/// </summary>
		internal static readonly string InternalSchemaTableMissingMessage = C1Localizer.GetString("Internal error (normally, you should not see this message): Specified table does not exists in schema.");
		internal static readonly string RetrieveFieldsConfirmMessage = C1Localizer.GetString("Do you want to retrieve fields (existing fields will be deleted)?");
		internal static readonly string RetrieveFieldsFailedMessage = C1Localizer.GetString("Could not retrieve fields. Check ConnectionString and DbTableName or SelectCommandText properties.");
		internal static readonly string DataAdapterBaseTypeMessage = C1Localizer.GetString("C1ExpressTable.DataAdapter must inherit from System.Data.Common.DbDataAdapter.");
		internal static readonly string DataAdapterRequiresSelectMessage = C1Localizer.GetString("C1ExpressTable.DataAdapter property can be specified only if C1ExpressTable.SelectCommandText is not empty.");

		//-------------------------------------------------
		//  component names
		internal static readonly string ExpressTableLabel = "ExpressTable";
		internal static readonly string NewRelationPrefix = "NewRelation";
		internal static readonly string CompositeTablePlaceholder = "<Composite...>";
		internal static readonly string CompositeTableMarker = "C1_DATAEXPRESS_COMPOSITE";
		/// <summary>
		/// CreateTableViewField passes this base name, both alone and followed by an underscore, to
		/// Schema.GetUniqueName when naming new view fields.
		/// </summary>
		internal static readonly string ExpressFieldPrefix = "ExpressField";
		internal static readonly string SqlTableMarker = "C1_SQLTABLE";
		//-------------------------------------------------
		//  other names
		internal static readonly string NoneLabel = "(none)";
	}
}
