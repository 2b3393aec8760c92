using System;
using System.Data;
using System.ComponentModel;
using C1.Util.Xml.Serialization;
using System.Xml.Serialization;
using C1.Util.Localization;
using App.Data.Designer;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// Defines a relationship between two <see cref="TableView"/> objects. A relation must correspond to an actual Relation object in the Schema object and
	/// is by default based on the foreign key/primary key constraints and the C1Column design attributes in the database it describes. For example, a data entity
	/// based on the EMPLOYEE database table and a data entity based on the DEPARTMENT database table could be described as being related (reflecting similarly in the
	/// DataView), if the EMPLOYEE table has a column that is a foreign key to the DEPARTMENT table's primary key. However, for usage in this
	/// diagram, the ViewRelation can be flipped so the parent entity of the relation is DEPARTMENT and the child entity is EMPLOYEE, because
	/// the relation is still "Master" (parent) to "Detail" (child), but the cardinality will be changed to Parents instead of Children.
	/// </summary>
	public class ViewRelation
	{
		/// <summary>
		/// The name fields below hold values read from XML. They are resolved into the object
		/// references in AfterDeserialize.
		/// </summary>
		Diagram diagram;
		Relation relation;
		TableView parent;
		TableView child;
		bool userDefinedRel;
		bool oneWayRelation;
		string relDefName = "";
		string parentName = "";
		string childName = "";
		/// <summary>
		/// These defaults must match the DefaultValue attributes on OuterJoinInManyToOne and
		/// ExposedInBinding so omitted XML values reload unchanged.
		/// </summary>
		bool outerJoinInManyToOne = true;
		bool exposedInBinding = true;

		/// <summary>
		/// Initializes a new instance of the <b>ViewRelation</b> class in the specified diagram, based on the specified
		/// relation. This constructor is provided for <see cref="SchemaManager"/> internal use only and should not be used programmatically.
		/// </summary>
		public ViewRelation(Diagram diagram, Relation relation)
		{
			// The relation adds itself to the diagram's list. The views' Parents and Children are
			// not updated until they rebuild their lists.
			this.diagram = diagram;
			this.relation = relation;
			if (this.diagram != null)
			{
				this.diagram.ViewRelations.Add(this);
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ViewRelation"/> class.
		/// </summary>
		public ViewRelation()
		{

		}

		/// <summary>
		/// Called after objects are created by the deserializer on a C1DataSchema,
		/// allowing us to resolve references.
		/// </summary>
		protected internal virtual void AfterDeserialize(Diagram diagram)
		{
			// Restore references from the stored names. A name that is not found leaves the
			// matching reference unchanged.
			this.diagram = diagram;

			// The relation must be resolved before Parent and Child are set. Their setters and
			// SchemaManager may read it.
			if (this.diagram.Schema != null && this.diagram.Schema.Relations.IndexOf(this.relDefName) != -1)
			{
				this.relation = this.diagram.Schema.Relations[this.relDefName];
			}

			// Assigning through the Parent and Child properties rather than the fields triggers
			// diagram view initialization and the SchemaManager notifications.
			if (this.diagram.TableViews.IndexOf(this.parentName) != -1)
			{
				this.Parent = this.diagram.TableViews[this.parentName];
			}
			if (this.diagram.TableViews.IndexOf(this.childName) != -1)
			{
				this.Child = this.diagram.TableViews[this.childName];
			}
		}

		string name = "";
		/// <summary>
		/// The name of this object used when it is serialized to an XML file.
		/// </summary>
		public override string ToString()
		{
			return name;
		}

		/// <summary>
		/// This returns the underlying join conditions oriented to this view relation. A non-simple
		/// or null relation yields an empty collection. A simple relation whose parent table
		/// matches the parent view's table yields its own join list. Otherwise each condition is
		/// copied with parent and child fields swapped. Parent must be set when the relation is
		/// simple.
		/// </summary>
		internal JoinConditionCollection BuildJoinConditions()
		{
			SimpleRelation relation = this.relation as SimpleRelation;
			if (relation == null)
			{
				return new JoinConditionCollection((Relation)null);
			}
			else
			{
				// When the views are flipped relative to the relation, the swapped copy is built
				// so callers always see the parent field on the parent view's side.
				if (this.parent.Table == relation.Parent)
					return relation.Joins;
				else
				{
					//Reverse the condition
					JoinConditionCollection reversedList = new JoinConditionCollection(relation, true);
					foreach (JoinCondition condition in relation.Joins)
					{
						JoinCondition newCondition = new JoinCondition(reversedList);
						newCondition.ParentField = condition.ChildField;
						newCondition.ChildField = condition.ParentField;
					}
					return reversedList;
				}
			}
		}

		internal Schema DiagramSchema
		{
			get
			{
				if (this.diagram == null)
					return null;
				return this.diagram.Schema;
			}
		}

		/// <summary>
		/// Gets the Diagram this relation belongs to. Gets null if the view relation is not in a Diagram.
		/// </summary>
		[C1Description("ViewRelation.Diagram", "Gets the diagram this view relation belongs to."), Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), C1Category("Schema")]
		public Diagram Diagram
		{
			get
			{
				return diagram;
			}
		}

		/// <summary>
		/// Gets or sets the C1Relation object that is based on an actual database relationship between tables.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), C1Description("ViewRelation.Relation", "Gets or sets the relation between tables this view relation is based on."), Editor(typeof(RelationshipEditor), typeof(System.Drawing.Design.UITypeEditor)), C1Category("Schema")]
		public Relation Relation
		{
			get
			{
				return relation;
			}
			// Assigning a relation is reported to SchemaManager as a user-added view relation, not
			// as a plain schema change.
			set
			{
				relation = value;
				SchemaManager.UserAddedViewRelation(this);
			}
		}

		/// <summary>
		/// Gets or sets the Relation object this view relation is based on, obtained from the serialized name in a Diagram XML file.
		/// Set by an internal mechanism.
		/// </summary>
		[Browsable(false), XmlAttribute(), EditorBrowsable(EditorBrowsableState.Advanced)]
		public string RelDefName
		{
			// The getter reads the live relation's name for saving. The setter only stores the
			// name for AfterDeserialize.
			get
			{
				if (relation != null)
				{
					return relation.Name;
				}
				else
				{
					return "";
				}
			}
			set
			{
				relDefName = value;
			}
		}

		/// <summary>
		/// Used by ToString and serialization.
		/// </summary>
		[XmlAttribute(), C1Description("ViewRelation.Name", "Gets or sets the name of the view relation."), DefaultValue(""), C1Category("Schema")]
		public string Name
		{
			get
			{
				return name;
			}
			set
			{
				name = value;
				SchemaManager.NotifySchemaChanged(this.DiagramSchema);
			}
		}

		/// <summary>
		/// Gets or sets the valid instance of TableView that serves as the parent (master) table view in this view relation.
		/// </summary>
		[C1Category("Schema"), C1Description("ViewRelation.Parent", "Gets or sets the parent table view."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public TableView Parent
		{
			get
			{
				return parent;
			}
			// Setting the parent re-initializes the diagram's table views when a diagram is
			// present. A null value throws when a relation is set, because the condition reads
			// value.Table.
			set
			{
				if (relation != null && value.Table != null && relation.Parent != null)
				{
				}
				parent = value;
				if (this.diagram != null)
					this.diagram.InitializeTableViews();

				SchemaManager.UserChangedViewRelationParent(this);
			}
		}

		/// <summary>
		/// Gets or sets the parent table view name. Set using the internal mechanism during deserialization.
		/// </summary>
		[Browsable(false), XmlAttribute(), EditorBrowsable(EditorBrowsableState.Advanced), DefaultValue("")]
		public string ParentName
		{
			// The getter reports the live parent view's name for saving. The setter only records a
			// name for AfterDeserialize.
			get
			{
				if (parent != null)
				{
					return parent.Name;
				}
				else
				{
					return "";
				}
			}
			set
			{
				parentName = value;
			}
		}

		/// <summary>
		/// Gets or sets the valid instance of TableView that serves as the child (detail) table view in this view relation.
		/// </summary>
		[C1Description("ViewRelation.Child", "Gets or sets the child table view."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), C1Category("Schema")]
		public TableView Child
		{
			get
			{
				return child;
			}
			// Setting the child re-initializes the diagram's table views when a diagram is
			// present. A null value throws when a relation is set, because the condition reads
			// value.Table.
			set
			{
				if (relation != null && value.Table != null && relation.Parent != null)
				{
				}
				child = value;
				if (this.diagram != null)
					this.diagram.InitializeTableViews();

				SchemaManager.UserChangedViewRelationChild(this);
			}
		}

		/// <summary>
		/// Gets or sets the child table view name. Set using the internal mechanism during deserialization.
		/// </summary>
		[Browsable(false), XmlAttribute(), EditorBrowsable(EditorBrowsableState.Advanced), DefaultValue("")]
		public string ChildName
		{
			// The getter reports the live child view's name for saving. The setter only records a
			// name for AfterDeserialize.
			get
			{
				if (child != null)
				{
					return child.Name;
				}
				else
				{
					return "";
				}
			}
			set
			{
				childName = value;
			}
		}

		/// <summary>
		/// Specifies whether SQL statements generated for the data view will use outer join or inner join. Normally an inner join is used for filling detail view data by default,
		/// but in some cases it can be useful to reverse this behavior. Assuming that a JoinConditions property has not been set in code to override the defaults, if
		/// the cardinality is ManyToOne and OuterJoinInManyToOne is false, an inner join will be used (even though "Outer" normally signifies a many-to-one fetch), but if
		/// OuterJoinInManyToOne is true an outer join will be used.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false), DefaultValue(true), XmlAttribute()]
		public virtual bool OuterJoinInManyToOne
		{
			get { return outerJoinInManyToOne; }
			set
			{
				outerJoinInManyToOne = value;
				SchemaManager.NotifySchemaChanged(this.DiagramSchema);
			}
		}

		/// <summary>
		/// The cardinality of this View Relation. By default it will be the same as its underlying Relation cardinality,
		/// but if Relation is flipped or the cardinality of the view relation otherwise deviates from that of the underlying relation, this will reflect that.
		/// </summary>
		[C1Category("Data"), C1Description("ViewRelation.Cardinality", "Gets view relation cardinality, which is determined by the relation cardinality with possible inversion."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public RelationCardinalityEnum Cardinality
		{
			// OneToMany is the fallback when parent, child or relation is missing. When the parent
			// view's table is not the relation's parent, the cardinality is inverted. OneToMany
			// becomes ManyToOne, and any other value becomes OneToMany.
			get
			{
				if (this.parent == null || this.child == null || this.relation == null)
					return RelationCardinalityEnum.OneToMany;
				if (this.parent.Table == relation.Parent)
				{
					return relation.Cardinality;
				}
				else
				{
					if (relation.Cardinality == RelationCardinalityEnum.OneToMany)
						return RelationCardinalityEnum.ManyToOne;
					else
						return RelationCardinalityEnum.OneToMany;
				}
			}
		}


		/// <summary>
		/// Specifies whether this relation is specified in code in the GetChildRows and GetParentRow events, and does not use an underlying Relation.
		/// If true, this table view relation is manually specified in the GetChildRows event. For example, a relation can be based on a C1DataDynamicView and
		/// specified in the GetChildRows event, even if the Relation property is set to null.
		/// </summary>
		[XmlAttribute(), DefaultValue(false), C1Category("Misc"), C1Description("ViewRelation.GetRowsEvent", "Gets or sets a value indicating whether relation is specified in code in GetChildRows and GetParentRow event (and not based on a Relation between tables).")]
		public virtual bool GetRowsEvent
		{
			get
			{
				return userDefinedRel;
			}
			set
			{
				userDefinedRel = value;
				SchemaManager.NotifySchemaChanged(this.DiagramSchema);
			}
		}

		/// <summary>
		/// Makes it possible to get child rows from a parent row, but not the other way around. Only applies if the GetRowsEvent property is true.
		/// </summary>
		[DefaultValue(false), XmlAttribute(), C1Category("Misc"), C1Description("ViewRelation.OneWay", "For a relation specified in code in GetChildRows event, indicates whether GetParentRow is not available.")]
		public virtual bool OneWay
		{
			get
			{
				return oneWayRelation;
			}
			set
			{
				oneWayRelation = value;
				SchemaManager.NotifySchemaChanged(this.DiagramSchema);
			}
		}

		/// <summary>
		/// When true, this relation is usable for binding a grid or similar control to get master-detail behavior, and is shown in the
		/// DataMember property of bound controls.
		/// </summary>
		[XmlAttribute(), DefaultValue(true), C1Category("Misc"), C1Description("ViewRelation.ExposedInBinding", "Gets or sets a value indicating whether relation is used for data binding (shown in the DataMember property of bound controls).")]
		public virtual bool ExposedInBinding
		{
			get
			{
				return exposedInBinding;
			}
			set
			{
				exposedInBinding = value;
				SchemaManager.NotifySchemaChanged(this.DiagramSchema);
			}
		}
	}
	/// <summary>
	/// This class shows OuterJoinInManyToOne and hides GetRowsEvent, OneWay, and ExposedInBinding for code generation.
	/// </summary>
	public class CompositeDefRelation : ViewRelation
	{
		/// <summary>
		/// Initializes a new instance of the <b>CompositeDefRelation</b> class in the specified diagram, based on the specified relation.
		/// </summary>
		public CompositeDefRelation(Diagram diagram, Relation relation) : base(diagram, relation)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <b>CompositeDefRelation</b> class.
		/// </summary>
		public CompositeDefRelation()
		{
		}

		/// <summary>
		/// Specifies whether SQL statements generated for the data view will use outer join or inner join. Normally an inner join is used for filling detail view data by default,
		/// but in some cases it can be useful to reverse this behavior. Assuming that a JoinConditions property has not been set in code to override the defaults, if
		/// the cardinality is ManyToOne and OuterJoinInManyToOne is false, an inner join will be used (even though "Outer" normally signifies a many-to-one fetch), but if
		/// OuterJoinInManyToOne is true an outer join will be used.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Always), Browsable(true), DefaultValue(true), XmlAttribute(), C1Category("Data"), C1Description("CompositeDefRelation.OuterJoinInManyToOne", "Gets or sets a value indicating whether to use outer join in generated SQL, if Cardinality=ManyToOne.")]
		public override bool OuterJoinInManyToOne
		{
			get { return base.OuterJoinInManyToOne; }
			set { base.OuterJoinInManyToOne = value; }
		}

		/// <summary>
		/// Specifies whether this relation is specified in code in the GetChildRows and GetParentRow events, and does not use an underlying Relation.
		/// If true, this table view relation is manually specified in the GetChildRows event. For example, a relation can be based on a C1DataDynamicView and
		/// specified in the GetChildRows event, even if the Relation property is set to null.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override bool GetRowsEvent
		{
			get { return base.GetRowsEvent; }
			set { base.GetRowsEvent = value; }
		}

		/// <summary>
		/// Makes it possible to get child rows from a parent row, but not the other way around. Only applies if the GetRowsEvent property is true.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override bool OneWay
		{
			get { return base.OneWay; }
			set { base.OneWay = value; }
		}

		/// <summary>
		/// When true, this relation is usable for binding a grid or similar control to get master-detail behavior, and is shown in the
		/// DataMember property of bound controls.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override bool ExposedInBinding
		{
			get { return base.ExposedInBinding; }
			set { base.ExposedInBinding = value; }
		}
	}
}
