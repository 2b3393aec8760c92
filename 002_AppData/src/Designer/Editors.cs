using System;
using System.ComponentModel;
using System.Drawing.Design;

namespace App.Data.Designer
{
	// The property editors the schema objects name in their Editor attributes. Until each gets
	// its editing UI, the property grid edits those properties as plain values.

	/// <summary>Picks the connection of a table from the schema's connections.</summary>
	internal class ConnectionEditor : UITypeEditor {}

	/// <summary>Picks the database table a table is bound to.</summary>
	internal class DBTableNameEditor : UITypeEditor {}

	/// <summary>Picks the database field a field is bound to.</summary>
	internal class DBFieldNameEditor : UITypeEditor {}

	/// <summary>Picks the .NET type of a field.</summary>
	internal class FieldTypeEditor : UITypeEditor {}

	/// <summary>Edits the constraints of a field or table.</summary>
	internal class ConstraintCollectionEditor : UITypeEditor {}

	/// <summary>Edits the calculations of a field.</summary>
	internal class CalculationCollectionEditor : UITypeEditor {}

	/// <summary>Picks a table of the schema.</summary>
	internal class EntityEditor : UITypeEditor {}

	/// <summary>Picks a field of a table.</summary>
	internal class EntityFieldEditor : UITypeEditor {}

	/// <summary>Picks a table view of the diagram.</summary>
	internal class DiagramEntityEditor : UITypeEditor {}

	/// <summary>Picks a field of a table view of the diagram.</summary>
	internal class DiagramFieldEditor : UITypeEditor {}

	/// <summary>Picks a relation of the schema.</summary>
	internal class RelationshipEditor : UITypeEditor {}

	/// <summary>Converts the native database type name of a field.</summary>
	public class FieldNativeDBTypeConverter : StringConverter {}
}
