using System.Xml;
using App.Data.Designer;
using C1.Util.Xml.Serialization;
using System.ComponentModel;
using System.Xml.Serialization;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// SimpleRelation is a part of the SchemaObjects object model.
	/// </summary>
	public class SimpleRelation : Relation
	{
		JoinConditionCollection _joinConditions;
        bool _overridable = false;
        bool _enforceConstraints = true;
		ReferentialIntegrityRuleEnum _updateCascadeRule = ReferentialIntegrityRuleEnum.Cascade;
		ReferentialIntegrityRuleEnum _deleteCascadeRule = ReferentialIntegrityRuleEnum.None;
        bool _updateCascadeServer = true;

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.SimpleRelation class containing specified parent and child tables.
		/// </summary>
		/// <param name="parentTable">Parent table of the relation.</param>
		/// <param name="childTable">Child table of the relation.</param>
		public SimpleRelation(Table parentTable, Table childTable)
			: base(parentTable.Schema, parentTable, childTable)
		{
			InitializeFields();
		}

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.SimpleRelation class as a member of specified schema.
		/// </summary>
		/// <param name="schema">Schema to which this relation belongs.</param>
		public SimpleRelation(Schema schema)
			: base(schema, null, null)
		{
			InitializeFields();
		}

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.SimpleRelation class.
		/// </summary>
		public SimpleRelation()
		{
			InitializeFields();
		}

		/// <summary>
		/// Every constructor calls this so Joins is never null, including the parameterless one
		/// used when loading XML.
		/// </summary>
		private void InitializeFields()
		{
			_joinConditions = new JoinConditionCollection(this);
		}

		/// <internalonly/>
		protected internal override void AfterDeserialize(Schema schema)
		{
			// Tables must be resolved first, because each join condition looks up its fields on
			// Parent and Child.
			base.AfterDeserialize(schema);
			
			foreach (JoinCondition jc in _joinConditions)
				jc.AfterDeserialize(_joinConditions);
		}

		/// <summary>
		/// Gets the joins collection of the relation.
		/// Joins - the pairs of fields in a relation that are used to associate parent and child rows.
		/// </summary>
		[CollectionElementType(typeof(JoinCondition))]
		[LocalizableCategory("Data")]
		[Browsable(false)]
		[LocalizableDescription("SimpleRelation.Joins", "Gets the joins collection of the relation.")]
		public JoinConditionCollection Joins
		{
			get
			{
				return _joinConditions;
			}
		}

		/// <internalonly/>
		[Browsable(false), DefaultValue(false), XmlAttribute]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool Overridable
		{
			get
			{
				return _overridable;
			}
			set
			{
				_overridable = value;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the rule prohibiting child rows without parent is enforced.
		/// </summary>
		[DefaultValue(true)]
		[LocalizableDescription("SimpleRelation.EnforceConstraints", "Gets or sets a value indicating whether the rule prohibiting child rows without parent is enforced.")]
		[LocalizableCategory("Data")]
		public bool EnforceConstraints
		{
			get
			{
				return _enforceConstraints;
			}
			set
			{
				_enforceConstraints = value;
				SchemaManager.SetModified(this.Schema);
			}
		}

		/// <summary>
		/// Gets or sets a value specifying the action applied to child rows when their parent key is modified.
		/// </summary>
		[DefaultValue(ReferentialIntegrityRuleEnum.Cascade)]
		[XmlAttribute]
		[LocalizableDescription("SimpleRelation.UpdateCascadeRule", "Gets or sets a value specifying the action applied to child rows when their parent key is modified.")]
		[LocalizableCategory("Update")]
		public ReferentialIntegrityRuleEnum UpdateCascadeRule
		{
			get
			{
				return _updateCascadeRule;
			}
			set
			{
				_updateCascadeRule = value;
				SchemaManager.SetModified(this.Schema);
			}
		}

		/// <summary>
		/// Gets or sets a value specifying the action applied to child rows when their parent key is deleted.
		/// </summary>
		[DefaultValue(ReferentialIntegrityRuleEnum.None)]
		[XmlAttribute]
		[LocalizableDescription("SimpleRelation.DeleteCascadeRule", "Gets or sets a value specifying the action applied to child rows when their parent key is deleted.")]
		[LocalizableCategory("Update")]
		public ReferentialIntegrityRuleEnum DeleteCascadeRule
		{
			get
			{
				return _deleteCascadeRule;
			}
			set
			{
				_deleteCascadeRule = value;
				SchemaManager.SetModified(this.Schema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the database performs cascade update of child key values when their parent key value is modified.
		/// </summary>
		[DefaultValue(true)]
		[XmlAttribute]
		[LocalizableDescription("SimpleRelation.UpdateCascadeServer", "Gets or sets a value indicating whether the database performs cascade update of child key values when their parent key value is modified.")]
		[LocalizableCategory("Update")]
		public bool UpdateCascadeServer
		{
			get
			{
				return _updateCascadeServer;
			}
			set
			{
				_updateCascadeServer = value;
				SchemaManager.SetModified(this.Schema);
			}
		}

		/// <internalonly/>
		protected internal override SimpleRelation BaseRelation
		{
			get
			{
				// A simple relation is its own base.
				return this;
			}
		}
	}
}
