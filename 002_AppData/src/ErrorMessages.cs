/*
 * Holds, as static read-only strings, the message texts the data layer raises, grouped by the kind
 * of object they concern. Each string except CompositeRelationPrefix is passed through T.Translate
 * in its field initializer, which runs once when the type is first initialized. Callers read the
 * fields directly. Some texts carry a {0} placeholder that string.Format fills, as
 * DisabledOperationException does. Others end with a separator so that an object's name can be
 * appended.
 */
using System;
using T = C1.Util.Localization.T;

namespace App.Data
{
	/// <summary>
	/// The texts of the errors the data layer raises. Messages that end with ": " or " " are
	/// followed by the name of the object at fault.
	/// </summary>
	internal class ErrorMessages
	{
		/// <summary>
		/// Only static members are read, so the private constructor keeps other classes from
		/// creating instances or deriving from the class.
		/// </summary>
		private ErrorMessages() {}

		// Row and table operations
		internal static readonly string ChangesAllowedOnlyForDesignerObjects = T.Translate("Changes can be accepted only in tables defined in the schema, not in views.");
		internal static readonly string ChangesAreNotAllowedIfChildsExist = T.Translate("Changes cannot be accepted in a table that is part of a composite table.");
		internal static readonly string RejectChangesAllowedOnlyForDesignerObjects = T.Translate("Changes can be rejected only in tables defined in the schema, not in views.");
		internal static readonly string ChangesAreNotAllowedIfNotAllChildsCollapsed = T.Translate("Changes cannot be rejected in a table that is part of a composite table.");
		internal static readonly string WrongTable = T.Translate("The field does not belong to the table of this row.");
		/// <summary>
		/// The {0} must be filled with string.Format before the text is shown; otherwise the braces
		/// appear in the message as written.
		/// </summary>
		internal static readonly string FieldCannotBeNull = T.Translate("Field {0} cannot be empty.");
		internal static readonly string ParentRowNotCommitted = T.Translate("The parent row has not been committed yet.");
		/// <summary>
		/// DisabledOperationException formats this with its OperationEnum value, so
		/// OperationEnum.Delete gives "The operation Delete is not allowed in this table."
		/// </summary>
		internal static readonly string OperationDisabled = T.Translate("The operation {0} is not allowed in this table.");
		/// <summary>A composite row could not be matched with the rows of its constituent tables.</summary>
		internal static readonly string CannotMergeRow = T.Translate("The row cannot be merged with an existing row of a constituent table.");

		// Keys
		internal static readonly string NoKeyForView = T.Translate("The table view has no primary key.");
		internal static readonly string NoKeyForTable = T.Translate("The table has no primary key.");
		internal static readonly string NeedPrimaryKeyField = T.Translate("The table must have a primary key field.");
		/// <summary>
		/// The text is about a key that is not unique, although the field name gives no hint of
		/// that; look it up by its text, not its name.
		/// </summary>
		internal static readonly string TableView = T.Translate("The key of the table view is not unique.");
		internal static readonly string TableViewHasNoPatternSyntax = T.Translate("The table view cannot be cached: it has no key to order its rows.");

		// Table views and data set definitions
		internal static readonly string OnlyNormalTableView = T.Translate("Only a table view in Normal data access mode can be used here.");
		internal static readonly string ViewErrFromView = T.Translate("A view cannot be based on another view: ");
		/// <summary>
		/// This text ends with a plain space and no colon, so the appended name reads as part of
		/// the sentence: adding "Orders" gives "...no data set definition named Orders".
		/// </summary>
		internal static readonly string UnknownDataSetDef = T.Translate("The schema has no data set definition named ");
		internal static readonly string NonSelectableCommand = T.Translate("The select command of a table cannot be made.");
		internal static readonly string UnconnectableTableView = T.Translate("A table view of the composite table cannot be connected to the others: ");
		/// <summary>
		/// This text ends with a full stop, unlike the two before it, so no name is meant to
		/// follow.
		/// </summary>
		internal static readonly string RelationBeforeGenerate = T.Translate("A relation is used before the tables it relates are made.");

		// Connections
		internal static readonly string NeedMultipleConnections = T.Translate("The constituent tables use different connections, which the composite table does not allow.");
		internal static readonly string NeedFirstConnection = T.Translate("The first constituent table of the composite table has no connection.");
		internal static readonly string RelationshipAcrossConnection = T.Translate("A relation of a composite table cannot join tables of different connections.");

		// Relations
		internal static readonly string Relation_Constructor = T.Translate("A relation needs a parent table and a child table of the same schema.");
		/// <summary>
		/// From here through NeedOneValidRelationship, every text ends with ": " and expects the
		/// offending relation's or table view's name after it; Relation_Constructor above ends with
		/// a full stop and takes none.
		/// </summary>
		internal static readonly string RelationForNonSimpleTable = T.Translate("A relation can only join simple tables: ");
		internal static readonly string RelationNeedsJoin = T.Translate("The relation has no join conditions: ");
		internal static readonly string CyclicRelationship = T.Translate("The relations form a cycle: ");
		internal static readonly string DuplicateEnforceConstraints = T.Translate("Two relations between the same fields both enforce constraints: ");
		internal static readonly string DuplicateDeleteCascadeRule = T.Translate("Two relations between the same fields both have a delete rule: ");
		internal static readonly string DuplicateUpdateCascadeRule = T.Translate("Two relations between the same fields both have an update rule: ");
		internal static readonly string DuplicateUpdateCascadeServer = T.Translate("Two relations between the same fields both cascade updates on the server: ");
		internal static readonly string ViewRelationWithoutRelation = T.Translate("The view relation is not based on a relation: ");
		internal static readonly string NeedOneValidRelationship = T.Translate("The table view is not related to the other table views of the composite table: ");

		// Composite tables
		internal static readonly string CompositeDefinitionMissing = T.Translate("The composite table has no definition: ");
		/// <summary>
		/// Like CompositeDefinitionMissing, these texts end with ": " so the composite table's name
		/// can follow, e.g. "...has a cycle: " plus that name.
		/// </summary>
		internal static readonly string CompositeDefinitionWithCircle = T.Translate("The definition of the composite table has a cycle: ");
		internal static readonly string CompositeMultipleParents = T.Translate("The definition of the composite table has more than one root: ");
		internal static readonly string CompositeNeedOneParent = T.Translate("The definition of the composite table needs exactly one root: ");
		/// <summary>
		/// This one ends with a full stop and takes no name, unlike the composite table texts just
		/// above it.
		/// </summary>
		internal static readonly string NonCompositeTableField = T.Translate("The field of a composite table is not a composite table field.");
		/// <summary>Prefix of the names of the relations made inside a composite table (not translated).</summary>
		internal static readonly string CompositeRelationPrefix = "_composite_rel_";

		// Fields
		internal static readonly string CompositeTableField_BadTableViewField = T.Translate("The table view field does not belong to the composite table definition.");
		/// <summary>
		/// This text and the one before it end with a full stop, so they are complete sentences
		/// with nothing appended.
		/// </summary>
		internal static readonly string TableViewField_BadTableField = T.Translate("The table field does not belong to the table of the table view.");
		/// <summary>
		/// This text has neither a placeholder nor a trailing separator, so a caller that adds a
		/// type name must supply its own separator.
		/// </summary>
		internal static readonly string UnsupportedTypeName = T.Translate("Unsupported type");
	}
}
