using System;
using App.Data.Designer;
using System.Xml.Serialization;
using System.Drawing.Design;
using System.ComponentModel;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// Relation is a part of the SchemaObjects object model.
	/// Serves as a base class for relation classes.
	/// </summary>
	public class Relation
	{
		string _name;
		Schema _schema;
		Table _parentTable;
		/// <summary>
		/// Names read from XML, used only in AfterDeserialize; the ParentName and ChildName getters
		/// report the resolved tables instead.
		/// </summary>
		string _refParentName = "";
		Table _childTable;
		string _refChildName = "";
		RelationCardinalityEnum _cardinality = RelationCardinalityEnum.OneToMany;

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.Relation class as a member of specified schema and containing specified parent and child tables.
		/// </summary>
		/// <param name="schema">Schema to which this relation belongs.</param>
		/// <param name="parentTable">Parent table of the relation.</param>
		/// <param name="childTable">Child table of the relation.</param>
		public Relation(Schema schema, Table parentTable, Table childTable)
		{
			// Both ends must belong to one schema; a null end skips the check so relations can be
			// built before tables are chosen.
			if (parentTable != null && childTable != null && parentTable.Schema != childTable.Schema)
				throw new SchemaException(ErrorMessages.Relation_Constructor, parentTable.Name + ", " + childTable.Name, typeof(Relation));

			_schema = schema;
			_parentTable = parentTable;
			_childTable = childTable;

			// This constructor registers the relation in the schema, so schema must not be null
			// and callers must not add it again.
			_schema.Relations.Add(this);
		}

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.Relation class.
		/// </summary>
		public Relation()
		{
		}

		/// <internalonly/>
		public override string ToString()
		{
			return _name;
		}

		/// <internalonly/>
		protected internal virtual void AfterDeserialize(Schema schema)
		{
			_schema = schema;
			// An unknown name leaves the end unchanged, and so null for a freshly loaded relation,
			// rather than throwing.
			if (_schema.Tables.IndexOf(_refParentName) != -1)
				_parentTable = _schema.Tables[_refParentName];
			if (_schema.Tables.IndexOf(_refChildName) != -1)
				_childTable = _schema.Tables[_refChildName];
		}

		/// <summary>
		/// Gets the schema the relation belongs to.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizableDescription("Relation.Schema", "Gets the schema the relation belongs to.")]
		[LocalizableCategory("Schema")]
		public Schema Schema
		{
			get
			{
				return _schema;
			}
		}

		/// <summary>
		/// Gets or sets the relation name.
		/// </summary>
		[XmlAttribute]
		[LocalizableDescription("Relation.Name", "Gets or sets the relation name.")]
		[LocalizableCategory("Schema")]
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
				SchemaManager.SetRelationNameModified(this);
			}
		}

		/// <summary>
		/// Gets or sets the parent table of the relation.
		/// </summary>
		[LocalizableDescription("Relation.Parent", "Gets or sets the parent table of the relation.")]
		[LocalizableCategory("Schema")]
		[Editor(typeof(EntityEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Table Parent
		{
			get
			{
				return _parentTable;
			}
			// Unlike the constructors, the setters do not check that both ends share a schema.
			set
			{
				_parentTable = value;
				SchemaManager.SetRelationParentModified(this);
			}
		}

		/// <summary>
		/// Gets or sets the parent table name.
		/// </summary>
		/// <remarks>
		/// The name of the table that is used as the parent table for this relation.
		/// Useful when referring to a given table in the partial code of a table.
		/// </remarks>
		[Browsable(false), XmlAttribute, EditorBrowsable(EditorBrowsableState.Never)]
		public string ParentName
		{
			get
			{
				if (_parentTable != null)
					return _parentTable.Name;
				else
					return "";
			}
			set
			{
				_refParentName = value;
			}
		}

		/// <summary>
		/// Gets or sets the child table of the relation.
		/// </summary>
		[LocalizableDescription("Relation.Child", "Gets or sets the child table of the relation.")]
		[LocalizableCategory("Schema")]
		[Editor(typeof(EntityEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Table Child
		{
			get
			{
				return _childTable;
			}
			set
			{
				_childTable = value;
				SchemaManager.SetRelationChildModified(this);
			}
		}

		/// <summary>
		/// Gets or sets the child table name.
		/// </summary>
		/// <remarks>
		/// The name of the table that is used as the child table for this relation.
		/// Useful when referring to a given table in the partial code of a table.
		/// </remarks>
		[Browsable(false), XmlAttribute, EditorBrowsable(EditorBrowsableState.Never)]
		public string ChildName
		{
			get
			{
				if (_childTable != null)
					return _childTable.Name;
				else
					return "";
			}
			set
			{
				_refChildName = value;
			}
		}

		/// <summary>
		/// Gets or sets one of the two RelationCardinalityEnum values.
		/// </summary>
		[LocalizableDescription("Relation.Cardinality", "Gets or sets one of the two RelationCardinalityEnum values.")]
		[DefaultValue(RelationCardinalityEnum.OneToMany)]
		[XmlAttribute]
		[LocalizableCategory("Data")]
		public RelationCardinalityEnum Cardinality
		{
			get
			{
				return _cardinality;
			}
			set
			{
				_cardinality = value;
				SchemaManager.SetModified(this.Schema);
			}
		}

		/// <internalonly/>
		protected internal virtual SimpleRelation BaseRelation
		{
			get
			{
				// Plain relations have no underlying simple relation; subclasses override this.
				return null;
			}
		}
	}
}
