using System;
using System.ComponentModel;
using System.Xml;
using System.Xml.Serialization;
using System.Drawing.Design;
using App.Data.Designer;
using C1.Util.Xml.Serialization;
using App.Data;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// CompositeTableField is a part of the SchemaObjects object model.
	/// </summary>
	public class CompositeTableField : TableField
	{
		/// <summary>
		/// Resolved target; null until AfterDeserialize finds the named view field or the
		/// TableViewField setter assigns one.
		/// </summary>
		private TableViewField _tableViewField;
		/// <summary>
		/// Names read from XML, kept only for resolving references in AfterDeserialize; the
		/// matching getters report the live reference instead.
		/// </summary>
		private string _refTableViewName = "";
		private string _refTableViewFieldName = "";

        /// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.CompositeTableField class as a member of specified CompositeTable.
		/// </summary>
		/// <param name="table">CompositeTable to which this field belongs.</param>
		public CompositeTableField(CompositeTable table)
			: base(table)
		{
		}

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.CompositeTableField class.
		/// </summary>
		public CompositeTableField()
		{
		}

		internal CompositeTableField(CompositeTable table, string fieldName)
			: base(table, fieldName)
		{
		}

		/// <internalonly/>
		protected internal override void AfterDeserialize(Table entity)
		{
			// Base restore runs first so that Table is set before it is cast to CompositeTable
			// below.
			base.AfterDeserialize(entity);
			if (Table == null)
				return;
			CompositeTableDef diagram = ((CompositeTable)Table).CompositeTableDef;
			// A missing diagram or unknown view name leaves _tableViewField unchanged rather than
			// throwing, so a stale reference loads as unbound.
			if (diagram != null && diagram.TableViews.IndexOf(_refTableViewName) != -1)
			{
				TableView tableView = diagram.TableViews[_refTableViewName];
				if (tableView.Fields.IndexOf(_refTableViewFieldName) != -1)
					_tableViewField = tableView.Fields[_refTableViewFieldName];
			}
			// RefField is assigned even when resolution failed, keeping it in step with
			// _tableViewField.
			RefField = _tableViewField;
		}

		/// <summary>
		/// Gets or sets the table view field on which this field is based.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Editor(typeof(DiagramFieldEditor), typeof(UITypeEditor))]
		[LocalizableCategory("Data")]
		[LocalizableDescription("CompositeTableField.TableViewField", "Gets or sets the table view field on which this field is based.")]
		public TableViewField TableViewField
		{
			get
			{
				return _tableViewField;
			}
			set
			{
				// Only fields from a view of this table's own CompositeTableDef are accepted; null
				// is allowed and unbinds the field.
				if (value != null && value.TableView.Diagram != ((CompositeTable)Table).CompositeTableDef)
					throw new ArgumentException(ErrorMessages.CompositeTableField_BadTableViewField);

				_tableViewField = value;
				this.RefField = _tableViewField;
				SchemaManager.SetCompositeTableFieldModified(this);
			}
		}

		/// <summary>
		/// Gets or sets the table view name.
		/// </summary>
		/// <remarks>
		/// The table view in the main table on which this composite table field is based.
		/// Useful when referring to a given table view in the partial code of a table.
		/// </remarks>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), XmlAttribute]
		public string TableViewName
		{
			get
			{
				// Reports the live reference, so after load this returns "" if the stored name did
				// not resolve.
				if (_tableViewField != null)
					return _tableViewField.TableView.Name;
				else
					return "";
			}
			set
			{
				_refTableViewName = value;
			}
		}

		/// <summary>
		/// Gets or sets the table view field name.
		/// </summary>
		/// <remarks>
		/// The table view field from the main table on which this composite table field is based.
		/// Useful when referring to a given table view field in the partial code of a table.
		/// </remarks>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), XmlAttribute]
		public string TableViewFieldName
		{
			get
			{
				if (_tableViewField != null)
					return _tableViewField.Name;
				else
					return "";
			}
			set
			{
				_refTableViewFieldName = value;
			}
		}

		/// <internalonly/>
		public override bool EffectiveReadOnly
		{
			get
			{
				// A read-only source field makes this field read-only regardless of its own
				// settings.
				if (_tableViewField != null && _tableViewField.EffectiveReadOnly)
					return true;
				return base.EffectiveReadOnly;
			}
		}

		/// <internalonly/>
		public override bool EffectiveReadOnlyUnlessNew
		{
			get
			{
				if (_tableViewField != null && _tableViewField.EffectiveReadOnlyUnlessNew)
					return true;
				return base.EffectiveReadOnlyUnlessNew;
			}
		}


		/// <internalonly/>
		[DefaultValue(false)]
		[XmlAttribute, Browsable(false)]
		public override bool PrimaryKey
		{
			get
			{
				// Derived, not stored: an unbound field is never a key, and the setter ignores
				// assignments.
				if (_tableViewField == null)
					return false;

				TableField tableField = _tableViewField.TableField;
				if (tableField == null || !tableField.PrimaryKey)
					return false;

				bool isPrimaryKey = true;
				// A key field of the underlying table stops being a key here when it is the child
				// side of any join into its view, since it then repeats the parent's key.
				foreach (ViewRelation vr in _tableViewField.TableView.Diagram.ViewRelations)
				{
					if (vr.Child == _tableViewField.TableView)
					{
						// Join conditions are rebuilt for each child relation on every read, so
						// this getter costs one build per matching relation.
						JoinConditionCollection joins = vr.BuildJoinConditions();
						foreach (JoinCondition jc in joins)
						{
							if (jc.ChildField == tableField)
							{
								isPrimaryKey = false;
								break;
							}
						}

						if (!isPrimaryKey)
							break;
					}
				}

				return isPrimaryKey;
			}
			set
			{
			}
		}

		/// <internalonly/>
		[XmlAttribute, Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DefaultValue(typeof(string), "Variant")]
		public override string OleDbDataType
		{
			get
			{
				return base.OleDbDataType;
			}
			set
			{
				base.OleDbDataType = value;
			}
		}

		/// <internalonly/>
		protected internal override TableViewField TargetDEntityField
		{
			get
			{
				// Unbound fields have no target; bound ones defer to the view field's own
				// resolution.
				if (_tableViewField == null)
					return null;
				return _tableViewField.TargetDEntityField;
			}
		}

		/// <internalonly/>
		public override bool Bound
		{
			get
			{
				// Bound means a view field was resolved or assigned, not just that a name was
				// loaded.
				return (_tableViewField != null);
			}
		}
	}
}
