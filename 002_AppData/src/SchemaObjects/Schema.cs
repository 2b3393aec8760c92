using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Xml.Serialization;
using C1.Util.Xml.Serialization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// A schema: its tables, relations, connections and data set definitions.
	/// </summary>
	public class Schema
	{
		private TableCollection tables;
		private RelationCollection relations;
		private ConnectionCollection connections;
		private DataSetDefCollection dataSetDefs;
		private bool modified;
		private bool isExpress;

		/// <summary>Makes user-object fields for table views while a designer edits the schema; null otherwise.</summary>
		internal SchemaBuilder schemaBuilder;

		public Schema()
		{
			tables = new TableCollection(this);
			relations = new RelationCollection(this);
			connections = new ConnectionCollection(this);
			dataSetDefs = new DataSetDefCollection(this);
		}

		public TableCollection Tables
		{
			get { return tables; }
		}

		public RelationCollection Relations
		{
			get { return relations; }
		}

		public ConnectionCollection Connections
		{
			get { return connections; }
		}

		public DataSetDefCollection DataSetDefs
		{
			get { return dataSetDefs; }
		}

		/// <summary>Whether the schema has been changed since it was loaded or saved.</summary>
		[XmlIgnore]
		public bool Modified
		{
			get { return modified; }
			set { modified = value; }
		}

		/// <summary>Reads a schema saved by Save and restores the references between its objects.</summary>
		public static Schema Load(Stream stream)
		{
			Schema schema = (Schema)new Serializer().Deserialize(stream, typeof(Schema));
			schema.AfterDeserialize();
			return schema;
		}

		/// <summary>Writes the schema to the stream as XML; the schema counts as unmodified after.</summary>
		public void Save(Stream stream)
		{
			new Serializer().Serialize(stream, this, null);
			modified = false;
		}

		/// <summary>
		/// Lets the objects read from XML restore their references, owners first: connections,
		/// then tables, then relations (which find tables and fields), then data set definitions
		/// (which find both).
		/// </summary>
		internal void AfterDeserialize()
		{
			foreach (Connection connection in connections)
				connection.AfterDeserialize(this);
			foreach (Table table in tables)
				table.AfterDeserialize(this);
			foreach (Relation relation in relations)
				relation.AfterDeserialize(this);
			foreach (DataSetDef dataSetDef in dataSetDefs)
				dataSetDef.AfterDeserialize(this);
			modified = false;
		}

		/// <summary>Whether the schema belongs to an express connection.</summary>
		internal bool IsExpress
		{
			get { return isExpress; }
			set { isExpress = value; }
		}

		/// <summary>
		/// Returns name if no other object of the list has it (names compared without regard to
		/// case); otherwise prefix followed by the first number that gives a free name.
		/// </summary>
		public static string GetUniqueName(IList list, string prefix, string name)
		{
			return GetUniqueName(list, prefix, name, null);
		}

		/// <summary>
		/// As GetUniqueName(list, prefix, name), where the object self does not count as a clash.
		/// </summary>
		public static string GetUniqueName(IList list, string prefix, string name, object self)
		{
			string candidate = name;
			int counter = 0;
			while (candidate == null || candidate.Length == 0 || IsNameTaken(list, candidate, self))
				candidate = prefix + (++counter).ToString(CultureInfo.InvariantCulture);
			return candidate;
		}

		private static bool IsNameTaken(IList list, string name, object self)
		{
			foreach (object item in list)
			{
				if (item == null || item == self)
					continue;
				PropertyInfo nameProperty = item.GetType().GetProperty("Name");
				string itemName = nameProperty == null ? null : nameProperty.GetValue(item, null) as string;
				if (string.Compare(itemName, name, true, CultureInfo.InvariantCulture) == 0)
					return true;
			}
			return false;
		}
	}

	/// <summary>
	/// A collection of schema objects found by their Name property (compared without regard to case).
	/// </summary>
	public abstract class NamedCollection : CollectionBase
	{
		private Schema schema;

		internal NamedCollection(Schema schema)
		{
			this.schema = schema;
		}

		internal Schema Schema
		{
			get { return schema; }
		}

		protected abstract string GetName(object item);

		public int IndexOf(string name)
		{
			for (int i = 0; i < Count; i++)
			{
				if (string.Compare(GetName(List[i]), name, true, CultureInfo.InvariantCulture) == 0)
					return i;
			}
			return -1;
		}

		public bool Contains(string name)
		{
			return IndexOf(name) >= 0;
		}

		protected object Find(string name)
		{
			int i = IndexOf(name);
			return i == -1 ? null : List[i];
		}
	}

	/// <summary>The tables of a schema.</summary>
	public class TableCollection : NamedCollection
	{
		internal TableCollection(Schema schema) : base(schema) {}

		public Table this[int index] { get { return (Table)List[index]; } }
		public Table this[string name] { get { return (Table)Find(name); } }
		public int Add(Table table) { return List.Add(table); }
		public void Remove(Table table) { List.Remove(table); }
		public int IndexOf(Table table) { return List.IndexOf(table); }
		protected override string GetName(object item) { return ((Table)item).Name; }
	}

	/// <summary>The relations of a schema.</summary>
	public class RelationCollection : NamedCollection
	{
		internal RelationCollection(Schema schema) : base(schema) {}

		public Relation this[int index] { get { return (Relation)List[index]; } }
		public Relation this[string name] { get { return (Relation)Find(name); } }
		public int Add(Relation relation) { return List.Add(relation); }
		public void Remove(Relation relation) { List.Remove(relation); }
		public int IndexOf(Relation relation) { return List.IndexOf(relation); }
		protected override string GetName(object item) { return ((Relation)item).Name; }
	}

	/// <summary>The data set definitions of a schema.</summary>
	public class DataSetDefCollection : NamedCollection
	{
		internal DataSetDefCollection(Schema schema) : base(schema) {}

		public DataSetDef this[int index] { get { return (DataSetDef)List[index]; } }
		public DataSetDef this[string name] { get { return (DataSetDef)Find(name); } }
		public int Add(DataSetDef dataSetDef) { return List.Add(dataSetDef); }
		public void Remove(DataSetDef dataSetDef) { List.Remove(dataSetDef); }
		protected override string GetName(object item) { return ((DataSetDef)item).Name; }
	}

	/// <summary>
	/// Thrown when the schema is not valid for what is asked of it; names the schema object at fault.
	/// </summary>
	public class SchemaException : Exception
	{
		private string objectName;
		private Type objectType;

		public SchemaException(string message, string objectName, Type objectType) : base(message)
		{
			this.objectName = objectName;
			this.objectType = objectType;
		}

		/// <summary>The name of the schema object at fault.</summary>
		public string ObjectName
		{
			get { return objectName; }
		}

		/// <summary>The type of the schema object at fault.</summary>
		public Type ObjectType
		{
			get { return objectType; }
		}
	}
}
