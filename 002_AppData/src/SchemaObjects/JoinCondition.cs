using System;
using System.Xml;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Drawing.Design;
using App.Data.Designer;
using C1.Util.Xml.Serialization;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// JoinCondition is a part of the SchemaObjects object model.
	/// Represents pair of fields, one on the parent, another on the child side of the relation.
	/// </summary>
	public class JoinCondition
	{
		// reference to the parent JoinConditionCollection
		JoinConditionCollection _joinConditions;
		// parent-side field of the join condition
		TableField _parentField;
		/// <summary>
		/// Name read from XML, used only in AfterDeserialize; ParentFieldName's getter reports the
		/// live field instead.
		/// </summary>
		string _refParentFieldName = "";
		// child-side field of the join condition
		TableField _childField;
		string _refChildFieldName = "";

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.JoinCondition class as a member of specified collection.
		/// </summary>
		/// <param name="owner">JoinConditionCollection object to which this join belongs.</param>
		public JoinCondition(JoinConditionCollection owner)
		{
			_joinConditions = owner;
			// A non-null owner gets this condition appended, which marks the schema modified
			// through the collection.
			if (_joinConditions != null)
				_joinConditions.Add(this);
		}

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.JoinCondition class.
		/// </summary>
		public JoinCondition()
		{
		}

		/// <internalonly/>
		public override string ToString()
		{
			// Format is "Table.Field = Table.Field", with "<?>" for an unset side and the table
			// prefix dropped when a field has no table.
			string s = "";

			if (_parentField != null)
			{
				if (_parentField.Table != null)
					s += _parentField.Table.ToString() + ".";
				s += _parentField.Name;
			}
			else
				s += "<?>";

			s += " = ";

			if (_childField != null)
			{
				if (_childField.Table != null)
					s += _childField.Table.ToString() + ".";
				s += _childField.Name;
			}
			else
				s += "<?>";

			return s;
		}

		/// <internalonly/>
		protected internal virtual void AfterDeserialize(JoinConditionCollection owner)
		{
			// owner and its Relation must not be null here; the relation's tables must already be
			// resolved.
			_joinConditions = owner;
			// An unknown or missing field name leaves that side unchanged rather than throwing.
			if (_joinConditions.Relation.Parent != null && _joinConditions.Relation.Parent.Fields.IndexOf(_refParentFieldName) != -1)
				_parentField = _joinConditions.Relation.Parent.Fields[_refParentFieldName];
			if (_joinConditions.Relation.Child != null && _joinConditions.Relation.Child.Fields.IndexOf(_refChildFieldName) != -1)
				_childField = _joinConditions.Relation.Child.Fields[_refChildFieldName];
		}

		internal Schema OwnerSchema
		{
			get
			{
				// Returns null for a detached condition instead of throwing.
				if (_joinConditions == null || _joinConditions.Relation == null)
					return null;
				return _joinConditions.Relation.Schema;
			}
		}
		
		/// <summary>
		/// Gets or sets the parent field of the join condition.
		/// </summary>
		[LocalizableDescription("JoinCondition.ParentField", "Gets or sets the parent field of the join condition.")]
		[LocalizableCategory("Data")]
		[Editor(typeof(EntityFieldEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LookupSource("Parent")]        
		public TableField ParentField
		{
			get
			{
				return _parentField;
			}
			set
			{
                // No check that the field belongs to the relation's Parent table.
                _parentField = value;
				SchemaManager.SetJoinParentFieldModified(this);
			}
		}

		/// <summary>
		/// Gets or sets the parent field name.
		/// </summary>
		/// <remarks>
		/// The parent field in the relation on which this join is based.
		/// Useful when referring to a given table field in the partial code of a table.
		/// </remarks>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), XmlAttribute]
		public string ParentFieldName
		{
			get
			{
				if (_parentField != null)
					return _parentField.Name;
				else
					return "";
			}
			set
			{
				_refParentFieldName = value;
			}
		}

		/// <summary>
		/// Gets or sets the child field of the join condition.
		/// </summary>
		[LocalizableCategory("Data")]
		[Editor(typeof(EntityFieldEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizableDescription("JoinCondition.ChildField", "Gets or sets the child field of the join condition.")]
		[LookupSource("Child")]        
		public TableField ChildField
		{
			get
			{
				return _childField;
			}
			set
			{
                // No check that the field belongs to the relation's Child table.
                _childField = value;
				SchemaManager.SetJoinChildFieldModified(this);
			}
		}

		/// <summary>
		/// Gets or sets the child field name.
		/// </summary>
		/// <remarks>
		/// The child field in the relation on which this join is based.
		/// Useful when referring to a given table field in the partial code of a table.
		/// </remarks>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), XmlAttribute]
		public string ChildFieldName
		{
			get
			{
				if (_childField != null)
					return _childField.Name;
				else
					return "";
			}
			set
			{
				_refChildFieldName = value;
			}
		}

		/// <summary>
		/// Gets the collection to which the join object belongs.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizableDescription("JoinCondition.Owner", "Gets the collection to which the join object belongs.")]
		[LocalizableCategory("Schema")]
		public JoinConditionCollection Owner
		{
			get
			{
				return _joinConditions;
			}
		}
	}
}
