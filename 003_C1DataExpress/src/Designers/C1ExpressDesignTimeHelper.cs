/*
 * Gives design-time code static access to members of express tables, connections, relations and
 * relation collections. Each method forwards its arguments to one member of the object passed in
 * and returns that member's result unchanged. The class is sealed and has only a private
 * constructor, and each method is hidden from editor browsing. Arguments are not checked, so a
 * null object whose member is called throws NullReferenceException.
 */
namespace C1.Data.Express.Designers
{
	using System.ComponentModel;
	using System.Collections;
	using App.Data.SchemaObjects;

	public sealed class C1ExpressDesignTimeHelper
	{
		/// <summary>
		/// With the class sealed and its only constructor private, no instances can exist and only
		/// the static members are usable.
		/// </summary>
		private C1ExpressDesignTimeHelper() { }

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static bool IsComposite(C1ExpressTable expressTable)
		{
			return expressTable.IsComposite;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static bool IsSqlBased(C1ExpressTable expressTable)
		{
			return expressTable.IsSqlBased;
		}

		/// <summary>
		/// The two overloads return the schema reached either through an express table or through a
		/// connection.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public static Schema Schema(C1ExpressTable expressTable)
		{
			return expressTable.Schema;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static Schema Schema(C1ExpressConnection connection)
		{
			return connection.Schema;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static string InternalConnectionString(C1ExpressTable expressTable)
		{
			return expressTable.InternalConnectionString;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static void SetCompositeTable(C1ExpressTable expressTable, CompositeTable ct)
		{
			expressTable.SetCompositeTable(ct);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static void RefreshExpressFields(C1ExpressTable expressTable)
		{
			expressTable.RefreshExpressFields();
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static void RefreshDataSet(C1ExpressConnection connection)
		{
			connection.RefreshDataSet();
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static ArrayList ExpressTablesArray(C1ExpressConnection expressConnection)
		{
			return expressConnection.ExpressTablesArray;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static void RefreshSchemaRelationName(C1ExpressRelation expressRelation)
		{
			expressRelation.RefreshSchemaRelName();
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static string ParentTableName(C1ExpressRelation expressRelation)
		{
			return expressRelation.ParentTableName;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static string ChildTableName(C1ExpressRelation expressRelation)
		{
			return expressRelation.ChildTableName;
		}

		/// <summary>
		/// Builds a relation on the given connection from a schema relation name and parent and
		/// child table names, passed through exactly as given.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public static C1ExpressRelation NewC1ExpressRelation(C1ExpressConnection conn, string schemaRelName, string parentName, string childName)
		{
			return new C1ExpressRelation(conn, schemaRelName, parentName, childName);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static void SetNewlyAdded(C1ExpressRelation expressRelation, bool value)
		{
			expressRelation.NewlyAdded = value;
		}

		/// <summary>
		/// Both indexes are passed to the collection unchanged.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public static void Swap(C1ExpressRelationCollection relations, int idx1, int idx2)
		{
			relations.Swap(idx1, idx2);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static System.ComponentModel.IComponent OwnDBConnection(C1ExpressConnection expressConnection)
		{
			return expressConnection.OwnDBConnection;
		}

		/// <summary>
		/// The only method here that calls a static member, so it needs no express object.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public static string SaveExpressSchemaToString(Schema schema)
		{
			return C1ExpressConnection.SaveExpressSchemaToString(schema);
		}

		/// <summary>
		/// Loading returns the schema that the connection builds from the XML text. Attaching a
		/// schema to the connection is a separate call.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public static Schema LoadSchemaFromString(C1ExpressConnection expressConnection, string schemaXml)
		{
			return expressConnection.LoadSchemaFromString(schemaXml);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static void AttachToSchema(C1ExpressConnection expressConnection, Schema schema)
		{
			expressConnection.AttachToSchema(schema);
		}

	} // End of C1ExpressDesignTimeHelper
}
