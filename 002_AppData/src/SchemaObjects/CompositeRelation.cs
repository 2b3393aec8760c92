using System;
using System.ComponentModel;
using System.Xml;
using System.Xml.Serialization;
using App.Data.Designer;
using C1.Util.Xml.Serialization;
using System.Drawing.Design;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// CompositeRelation is a part of the SchemaObjects object model.
	/// </summary>
	public class CompositeRelation : Relation
	{
		SimpleRelation _simpleRelation;
		string _refSimpleRelationName = "";
		TableView _parentTableView;
		string _refParentTableViewName = "";
		TableView _childTableView;
		string _refChildTableViewName = "";

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.CompositeRelation class.
		/// </summary>
		/// <param name="simpleRel">Simple relation on which this CompositeRelation is based.</param>
		/// <param name="parentTable">Parent table of the relation.</param>
		/// <param name="childTable">Child table of the relation.</param>
		public CompositeRelation(SimpleRelation simpleRel, Table parentTable, Table childTable)
			: base(simpleRel.Schema, parentTable, childTable)
		{
			// simpleRel must not be null; its schema becomes this relation's schema.
			_simpleRelation = simpleRel;
		}

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.CompositeRelation class.
		/// </summary>
		/// <param name="schema">Schema to which this relation belongs.</param>
		public CompositeRelation(Schema schema)
			: base(schema, null, null)
		{
		}

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.CompositeRelation class.
		/// </summary>
		public CompositeRelation()
		{
		}

		/// <internalonly/>
		protected internal override void AfterDeserialize(Schema schema)
		{
			// Parent and Child must be resolved before the table views below can be looked up on
			// them.
			base.AfterDeserialize(schema);
		
			// A relation with this name that is not a SimpleRelation yields null through the as
			// cast.
			if (Schema.Relations.IndexOf(_refSimpleRelationName) != -1)
				_simpleRelation = this.Schema.Relations[_refSimpleRelationName] as SimpleRelation;

			// View names are looked up only when an end is a CompositeTable; other ends leave the
			// view reference null.
			CompositeTable cTable = this.Parent as CompositeTable;
			// Assumes a composite table always has a CompositeTableDef; an unknown view name
			// leaves the reference unchanged.
			if (cTable != null && cTable.CompositeTableDef.TableViews.IndexOf(_refParentTableViewName) != -1)
				_parentTableView = cTable.CompositeTableDef.TableViews[_refParentTableViewName];

			cTable = this.Child as CompositeTable;
			if (cTable != null && cTable.CompositeTableDef.TableViews.IndexOf(_refChildTableViewName) != -1)
				_childTableView = cTable.CompositeTableDef.TableViews[_refChildTableViewName];
		}

		/// <summary>
		/// Gets or sets the SimpleRelation on which this composite relation is based.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Editor(typeof(RelationshipEditor), typeof(UITypeEditor))]
		[LocalizableDescription("CompositeRelation.SimpleRelation", "Gets or sets the SimpleRelation on which this composite relation is based.")]
		[LocalizableCategory("Schema")]
		public SimpleRelation SimpleRelation
		{
			get
			{
				return _simpleRelation;
			}
			set
			{
				_simpleRelation = value;
				SchemaManager.SetModified(this.Schema);
			}
		}

		/// <summary>
		/// Gets or sets the simple relation name.
		/// </summary>
		/// <remarks>
		/// The simple relation on which this composite relation is based.
		/// Useful when referring to a given simple relation in the partial code of a table.
		/// </remarks>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), XmlAttribute]
		public string SimpleRelationName
		{
			get
			{
				if (_simpleRelation != null)
					return _simpleRelation.Name;
				else
					return "";
			}
			set
			{
				_refSimpleRelationName = value;
			}
		}

		/// <summary>
		/// Gets or sets the table view in the Parent composite table that is used as the parent table for the SimpleRelation.
		/// </summary>
		[Editor(typeof(DiagramEntityEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LookupSource("Parent")]
		[LocalizableCategory("Schema")]
		[LocalizableDescription("CompositeRelation.ParentTableView", "Gets or sets the table view in the Parent composite table that is used as the parent table for the SimpleRelation.")]
		public TableView ParentTableView
		{
			get
			{
				return _parentTableView;
			}
			// The view is not checked against Parent's CompositeTableDef here.
			set
			{
				_parentTableView = value;
				SchemaManager.SetModified(this.Schema);
			}
		}

		/// <summary>
		/// Gets or sets the parent table view name.
		/// </summary>
		/// <remarks>
		/// The table view in the composite parent table that is used as the parent table for the simple relation on which this composite relation is based.
		/// Useful when referring to a given table view in the partial code of a table.
		/// </remarks>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), XmlAttribute]
		public string ParentTableViewName
		{
			get
			{
				// Reports the live reference, so "" after load means the stored name did not
				// resolve.
				if (_parentTableView != null)
					return _parentTableView.Name;
				else
					return "";
			}
			set
			{
				_refParentTableViewName = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the table view in the Child composite table that is used as the child table for the SimpleRelation.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Editor(typeof(DiagramEntityEditor), typeof(UITypeEditor))]
		[LookupSource("Child")]
		[LocalizableCategory("Schema")]
		[LocalizableDescription("CompositeRelation.ChildTableView", "Gets or sets the table view in the Child composite table that is used as the child table for the SimpleRelation.")]
		public TableView ChildTableView
		{
			get
			{
				return _childTableView;
			}
			set
			{
				_childTableView = value;
				SchemaManager.SetModified(this.Schema);
			}
		}

		/// <summary>
		/// Gets or sets the child table view name.
		/// </summary>
		/// <remarks>
		/// The table view in the composite child table that is used as the child table for the simple relation on which this composite relation is based.
		/// Useful when referring to a given table view in the partial code of a table.
		/// </remarks>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), XmlAttribute]
		public string ChildTableViewName
		{
			get
			{
				if (_childTableView != null)
					return _childTableView.Name;
				else
					return "";
			}
			set
			{
				_refChildTableViewName = value;
			}
		}

		/// <internalonly/>
		protected internal override SimpleRelation BaseRelation
		{
			get
			{
				// May be null when no simple relation was assigned or the name did not resolve.
				return _simpleRelation;
			}
		}
	}
}
