using System;
using C1.Util.Xml.Serialization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// SimpleTable represents a database table or a linear table.
	/// </summary>
	[Serializable]
	public abstract class SimpleTable : Table
	{
		/// <summary>
		/// Creates a SimpleTable object.
		/// </summary>
		/// <param name="schema">The schema to which the table is added.</param>
		/// <param name="userObjPrototype">The prototype of user objects.</param>
		protected SimpleTable(Schema schema, C1DataRow userObjPrototype)
			: base(schema, userObjPrototype)
		{}

		/// <summary>
		/// Creates a SimpleTable object.
		/// </summary>
		/// <param name="schema">The schema to which the table is added.</param>
		protected SimpleTable(Schema schema) : base(schema)
		{}

		/// <summary>
		/// Creates a SimpleTable object.
		/// </summary>
		protected SimpleTable() : base()
		{}
	}
}
