/*
 * Provides the pieces the schema comparison designer uses to report results: a tree node type that
 * formats its own label, and a table of localized message templates. DiffNode formats its label
 * from a composite format string and its arguments with the current UI culture, and keeps the
 * first argument as its Tag. Its Add overloads create and attach a child node and return it, so
 * callers can build nested result trees step by step. DesignerMessages holds the format strings
 * for errors, warnings, OK lines and progress text; their placeholders are filled in when they are
 * passed to DiffNode or String.Format.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;

using App.Data.SchemaObjects;
using C1.Util.Localization;
using System.Globalization;

namespace App.Data.Designer
{
	/// <summary>
	/// A node for TreeView representing comparison results.
	/// </summary>
	public sealed class DiffNode : TreeNode
	{
		/// <exclude/>
		public DiffNode(int imageIndex, string str, object tag)
		{
			// The label is formatted immediately, so str must be a valid format string that uses
			// only the {0} placeholder.
			Init(imageIndex, str, tag);
		}

		/// <exclude/>
		public DiffNode(int imageIndex, string str, object tag, object tag2)
		{
			// str may use {0} and {1}; tag becomes the node's Tag and tag2 only appears in the
			// label.
			Init(imageIndex, str, tag, tag2);
		}

		/// <exclude/>
		public DiffNode()
		{
		}

		/// <exclude/>
		public void Init(int imageIndex, string str, object tag)
		{
			// The same image is used whether or not the node is selected, so selecting a result
			// row does not change its icon.
			ImageIndex = SelectedImageIndex = imageIndex;
			// String.Format throws FormatException if str refers to a placeholder beyond {0}; for
			// example, "Table {0}: OK." with tag "Orders" gives "Table Orders: OK.".
			Text = String.Format(CultureInfo.CurrentUICulture, str, tag);
			// Tag keeps the formatted object itself rather than its text, so code handling the
			// node can get back to that object.
			Tag = tag;
		}

		/// <exclude/>
		public void Init(int imageIndex, string str, object tag, object tag1)
		{
			ImageIndex = SelectedImageIndex = imageIndex;
			// Only the first argument is stored in Tag; tag1 is used only in the label text.
			Text = String.Format(CultureInfo.CurrentUICulture, str, tag, tag1);
			Tag = tag;
		}

		/// <exclude/>
		public void Init(int imageIndex, string str, object tag, object tag1, object tag2)
		{
			ImageIndex = SelectedImageIndex = imageIndex;
			Text = String.Format(CultureInfo.CurrentUICulture, str, tag, tag1, tag2); 
			Tag = tag;
		}

		/// <exclude/>
		public DiffNode Add(int imageIndex, string str, object tag)
		{
			// Builds the child through the parameterless constructor and Init, so it is formatted
			// the same way as a node created with the matching constructor.
			DiffNode node = new DiffNode();
			node.Init(imageIndex, str, tag);
			// The new node is attached under this node before it is returned, so the caller can
			// add grandchildren to the returned node.
			Nodes.Add(node);
			return node;
		}
		
		/// <exclude/>
		public DiffNode Add(int imageIndex, string str, object tag, object tag1)
		{
			DiffNode node = new DiffNode();
			node.Init(imageIndex, str, tag, tag1);
			Nodes.Add(node);
			return node;
		}

		/// <exclude/>
		public DiffNode Add(int imageIndex, string str, object tag, object tag1, object tag2)
		{
			DiffNode node = new DiffNode();
			node.Init(imageIndex, str, tag, tag1, tag2);
			Nodes.Add(node);
			return node;
		}
	}

	/// <summary>
	/// Holds the messages reported while comparing a schema with database objects.
	/// </summary>
	internal class DesignerMessages
	{
		/// <summary>
		/// Every template is passed through the localizer once, when this class is first used;
		/// later changes to the UI culture do not change these strings.
		/// </summary>
		internal static readonly string ConnectionErrorMessage = C1.Util.Localization.C1Localizer.GetString("Connection error: Could not connect to {0}. Error message: {1}");
		internal static readonly string GenericErrorMessage = C1.Util.Localization.C1Localizer.GetString("Error: {0}");
		internal static readonly string FieldRetrievalErrorMessage = C1.Util.Localization.C1Localizer.GetString("Error: Could not retrieve fields for SQL-based table {0}. Error message: {1}");

		internal static readonly string ComparingObjectsMessage = C1.Util.Localization.C1Localizer.GetString("Comparing objects from {0}...");
		/// <summary>
		/// {0} is the error count and {1} is the warning count.
		/// </summary>
		internal static readonly string ComparisonFinishedMessage = C1.Util.Localization.C1Localizer.GetString("Comparison finished. Total {0} error(s), {1} warning(s).");

		internal static readonly string TableIssuesHeader = C1.Util.Localization.C1Localizer.GetString("Table {0} (Schema table name: {1}) errors/warnings");
		internal static readonly string TableOkMessage = C1.Util.Localization.C1Localizer.GetString("Table {0} (Schema table name: {1}): OK.");
		internal static readonly string TableMissingWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Table {0} does not exist in the schema.");
		internal static readonly string BoundTableMissingError = C1.Util.Localization.C1Localizer.GetString("Error: Bound schema table {0} has no corresponding database table '{1}'.");
		internal static readonly string EmptySelectCommandWarning = C1.Util.Localization.C1Localizer.GetString("Warning: SelectCommandText property is empty.");

		internal static readonly string FieldMissingWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Field {0}.{1} does not exist in the schema table.");
		internal static readonly string BoundFieldDbNameError = C1.Util.Localization.C1Localizer.GetString("Error: Bound schema field {0} has incorrect DbFieldName property (does not exist in the database).");
		internal static readonly string SqlFieldDbNameError = C1.Util.Localization.C1Localizer.GetString("Error: SQL-based schema field {0} has incorrect DbFieldName property.");
		internal static readonly string FieldPropertyInconsistentWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Schema field {0} has {1} property value inconsistent with the database field property value. Recommended value: {2}");

		/// <summary>
		/// The text shows argument {1} before {0}, while RelationOkMessage shows {0} first, so the
		/// same argument order lands in different places in these two templates.
		/// </summary>
		internal static readonly string RelationIssuesHeader = C1.Util.Localization.C1Localizer.GetString("Relation {1} (Schema relation name: {0}) errors/warnings");
		internal static readonly string RelationOkMessage = C1.Util.Localization.C1Localizer.GetString("Relation {0} (Schema relation name: {1}): OK.");
		internal static readonly string DatabaseRelationNotInSchemaWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Database relationship {0} has no corresponding schema relation. Relationship condition(s):");
		internal static readonly string RelationConditionMissingWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Database relationship condition {1} does not exist in the schema relation {0}.");
		internal static readonly string SchemaRelationNotInDatabaseWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Schema relation {0} has no corresponding database relationship.");
		internal static readonly string JoinConditionMissingWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Schema join condition {0} does not exist in the database relationship.");
		/// <summary>
		/// Takes no arguments and can be used as it is, without formatting.
		/// </summary>
		internal static readonly string CardinalityMismatchError = C1.Util.Localization.C1Localizer.GetString("Error: Schema relation Cardinality is inconsistent with database relationship cardinality (set to RelationCardinalityEnum.OneToMany).");
		internal static readonly string TableRelationMissingWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Database relationship {2} has no corresponding schema relation between tables {0} and {1}. Relationship condition(s):");
		internal static readonly string RelationDifferentConnectionsWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Could not process schema relation {0}. Its parent and child tables use different connections.");
		internal static readonly string RelationTableNotSpecifiedWarning = C1.Util.Localization.C1Localizer.GetString("Warning: Could not process schema relation {0}. Parent or child table not specified.");

		/// <summary>
		/// These progress texts have no placeholders.
		/// </summary>
		internal static readonly string ConnectingMessage = C1.Util.Localization.C1Localizer.GetString("Connecting to the database...");
		internal static readonly string ComparingTablesMessage = C1.Util.Localization.C1Localizer.GetString("Comparing tables...");
		internal static readonly string ComparingRelationsMessage = C1.Util.Localization.C1Localizer.GetString("Comparing relations...");

	}
}
