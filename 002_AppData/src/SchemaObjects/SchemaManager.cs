/*
 * Static hooks that schema objects call when they change; each works out the owning schema,
 * directly or through a diagram, table, field, relation, join condition or table view, and sets
 * its Modified flag through SetModified. The class keeps no state. EnsureUniqueNameDiagram and
 * EnsureUniqueName keep a table view's name unique within its diagram.
 */
using System;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// Told by the schema objects of each change made to them: marks their schema modified and
	/// keeps the names that must be unique unique.
	/// </summary>
	internal class SchemaManager
	{
		/// <summary>
		/// The class has only static members, so no instance of it is made.
		/// </summary>
		private SchemaManager() {}

		internal static void SetModified(Schema schema)
		{
			// A null owning schema is skipped, so a change to an object with no schema marks
			// nothing.
			if (schema != null)
				schema.Modified = true;
		}

		internal static void Modify(Schema schema) { SetModified(schema); }
		internal static void Modify(Diagram diagram) { SetModified(diagram.Schema); }
		internal static void OnSchemaChange(Schema schema) { SetModified(schema); }
		internal static void OnStructureChanged(Schema schema) { SetModified(schema); }
		internal static void OnDatabaseChanged(Schema schema) { SetModified(schema); }
		internal static void NotifySchemaChanged(Schema schema) { SetModified(schema); }

		/// <summary>
		/// Only the resolved schema is checked for null: a null table, field, relation, join or
		/// view passed to these hooks throws a NullReferenceException.
		/// </summary>
		internal static void OnTableChange(Table table) { SetModified(table.Schema); }
		internal static void OnTableFieldsChange(Table table) { SetModified(table.Schema); }
		internal static void OnFieldChanged(Field field) { SetModified(field.OwnerSchema); }
		internal static void OnFieldStructureChanged(Field field) { SetModified(field.OwnerSchema); }
		internal static void OnTableFieldAdd(Field field) { SetModified(field.OwnerSchema); }
		internal static void OnTableFieldRemove(Field field) { SetModified(field.OwnerSchema); }
		internal static void OnTableViewFieldAdd(Field field) { SetModified(field.OwnerSchema); }
		internal static void OnTableViewFieldRemove(Field field) { SetModified(field.OwnerSchema); }
		internal static void SetCompositeTableFieldModified(Field field) { SetModified(field.OwnerSchema); }

		internal static void SetRelationNameModified(Relation relation) { SetModified(relation.Schema); }
		internal static void SetRelationParentModified(Relation relation) { SetModified(relation.Schema); }
		internal static void SetRelationChildModified(Relation relation) { SetModified(relation.Schema); }
		internal static void SetJoinParentFieldModified(JoinCondition join) { SetModified(join.OwnerSchema); }
		internal static void SetJoinChildFieldModified(JoinCondition join) { SetModified(join.OwnerSchema); }
		internal static void ResetJoinConditionRefs(JoinCondition join) { SetModified(join.OwnerSchema); }

		internal static void UserAddedViewRelation(ViewRelation relation) { SetModified(relation.DiagramSchema); }
		internal static void UserChangedViewRelationParent(ViewRelation relation) { SetModified(relation.DiagramSchema); }
		internal static void UserChangedViewRelationChild(ViewRelation relation) { SetModified(relation.DiagramSchema); }

		internal static void OnAdd(TableView tableView) { SetModified(tableView.DiagramSchema); }
		internal static void OnRemove(TableView tableView) { SetModified(tableView.DiagramSchema); }
		internal static void OnAdd(ViewRelation relation) { SetModified(relation.DiagramSchema); }
		internal static void OnRemove(ViewRelation relation) { SetModified(relation.DiagramSchema); }

		/// <summary>
		/// Gives the table view a name that no other view of its diagram has.
		/// </summary>
		internal static void EnsureUniqueNameDiagram(TableView tableView)
		{
			// A view with no diagram has no names to clash with; it returns without marking any
			// schema modified.
			if (tableView.Diagram == null)
				return;
			// The view's current name is passed as both base and candidate, along with the view
			// itself. The name is reassigned only when the result differs.
			string name = Schema.GetUniqueName(tableView.Diagram.TableViews, tableView.Name, tableView.Name, tableView);
			if (name != tableView.Name)
				tableView.Name = name;
			// The schema is marked modified even when the name was kept.
			SetModified(tableView.DiagramSchema);
		}

		/// <summary>
		/// After the view's table changed: the view keeps a name unique in its diagram; a given
		/// name, if any, is tried first.
		/// </summary>
		internal static void EnsureUniqueName(TableView tableView, string name)
		{
			// A given name is assigned as it is, with no uniqueness check against the diagram;
			// only a null name leads to EnsureUniqueNameDiagram.
			if (name != null)
				tableView.Name = name;
			else
				EnsureUniqueNameDiagram(tableView);
		}
	}
}
