using System;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Xml;
using System.Drawing.Design;
using App.Data;
using App.Data.Designer;
using C1.Util.Xml.Serialization;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// TableViewField is a part of the SchemaObjects object model.
	/// </summary>
	public class TableViewField : Field
	{
		private TableView _tableView;
		private TableField _tableField;
		/// <summary>
		/// Name read from XML for resolution in AfterDeserialize; TableFieldName's getter reports
		/// the live field instead.
		/// </summary>
		private string _refTableFieldName = "";
		
		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.TableViewField class as a member of specified App.Data.SchemaObjects.TableView.
		/// </summary>
		/// <param name="tableView">TableView to which this field belongs.</param>
		public TableViewField(TableView tableView)
			: base(tableView)
		{
			_tableView = tableView;
			if (_tableView != null)
			{
				// This constructor registers the field in the view's Fields, so callers must not
				// add it again.
				_tableView.Fields.Add(this);
				this.OwnerSchema = _tableView.DiagramSchema;
			}
		}

		/// <summary>
		/// Creates a new instance of App.Data.SchemaObjects.TableViewField class.
		/// </summary>
		public TableViewField()
		{
		}

		/// <internalonly/>
		public override string ToString()
		{
			if (TableView != null)
				return TableView.Name + "." + this.Name;
			else
				return Name;
		}
		
		/// <internalonly/>
		protected internal virtual void AfterDeserialize(TableView diagramEntity)
		{
			_tableView = diagramEntity;
			// Owner is restored first so the view is known even when the field name fails to
			// resolve.
			this.OwnerTable = _tableView;

			// A missing view, missing table or unknown name leaves _tableField unchanged and the
			// field unbound, without throwing.
			if (diagramEntity != null && diagramEntity.Table != null && diagramEntity.Table.Fields.IndexOf(_refTableFieldName) != -1)
				_tableField = diagramEntity.Table.Fields[_refTableFieldName];
			RefField = _tableField;
		}

		/// <internalonly/>
		internal void AddToTableView(TableView tableView)
		{
			_tableView = tableView;
			// Unlike the constructor, OwnerSchema is not set here.
			_tableView.Fields.Add(this);
		}
		
		/// <summary>
		/// Gets the table view to which the field belongs.
		/// </summary>
		[LocalizableDescription("TableViewField.TableView", "Gets or sets the table view to which the field belongs.")]
		[LocalizableCategory("Data")]
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public TableView TableView
		{
			get
			{
				return _tableView;
			}
		}

		/// <summary>
		/// Gets or sets the table field on which this field is based.
		/// </summary>
		[LocalizableDescription("TableViewField.TableField", "Gets or sets the table field on which this field is based.")]
		[LocalizableCategory("Data")]
		[LookupSource("Table")]
		[Editor(typeof(EntityFieldEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public TableField TableField
		{
			get
			{
				return _tableField;
			}
			set
			{
                // _tableView must be set before this setter runs; the field must come from the
                // view's own table, and null unbinds.
                if (value != null && value.Table != _tableView.Table)
					throw new ArgumentException(ErrorMessages.TableViewField_BadTableField);
		
				_tableField = value;
				this.RefField = _tableField;
				SchemaManager.SetModified(this.OwnerSchema);
			}
		}

		/// <summary>
		/// Gets or sets the table field name.
		/// </summary>
		/// <remarks>
		/// The table field in the main table on which this table view field is based.
		/// Useful when referring to a given table field in the partial code of a table.
		/// </remarks>
		[Browsable(false), XmlAttribute, EditorBrowsable(EditorBrowsableState.Never)]
		public string TableFieldName
		{
			get
			{
				if (_tableField != null)
					return _tableField.Name;
				else
					return "";
			}
			set
			{
				_refTableFieldName = value;
			}
		}

		#region Read-only

		/// <internalonly/>
		public override bool EffectiveReadOnly
		{
			get
			{
				if (_tableField != null && _tableField.EffectiveReadOnly)
					return true;
                // With no read-only source field, the field is read-only if marked itself or if
                // its view is read-only.
                return (this.ReadOnly || _tableView.EffectiveReadOnly);
			}
		}

		/// <internalonly/>
		public override bool EffectiveReadOnlyUnlessNew
		{
			get
			{
				if (_tableField != null && _tableField.EffectiveReadOnlyUnlessNew)
					return true;
				return base.EffectiveReadOnlyUnlessNew;
			}
		}

		#endregion

		#region Primary key

        /// <internalonly/>
		[DefaultValue(false)]
		[XmlAttribute, Browsable(false)]
		public override bool PrimaryKey
		{
			get
			{
				// Derived from the source field; assignments are ignored.
				return (_tableField != null && _tableField.PrimaryKey);
			}
			set
			{
			}
		}

		#endregion
		
		/// <internalonly/>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[XmlAttribute, Browsable(false)]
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
				if (_tableField == null)
					return null;

				// Follows the source field's target when it has one, otherwise this field is the
				// end of the chain.
				if (_tableField.TargetDEntityField != null)
					return _tableField.TargetDEntityField;

				return this;
			}
		}

		/// <internalonly/>
        public override bool Bound
		{
			get
			{
				return (_tableField != null);
			}
		}
	}
}
