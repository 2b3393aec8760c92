using System;
using System.Xml;
using System.Xml.Serialization;
using System.Drawing.Design;
using System.ComponentModel;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	// Represents the description of a table.
	// This a base class for all tables which store data in database tables ("blind" tables).
	// Table classes are not components themselves, components interact with Table objects.
	[Serializable]
	public abstract class Table : BaseTable
	{
		private TableFieldCollection _fields;
		private string _name = "";

		// Table data update settings
		private TableUpdateLocateModeEnum _updateLocateMode = TableUpdateLocateModeEnum.PrimaryKeyAndChangedFields;
		private TableUpdateRefreshModeEnum _updateRefreshMode = TableUpdateRefreshModeEnum.IfPossible;
		private bool _ignoreDeleteError = true;

		/// <summary>
		/// Creates a Table object.
		/// </summary>
		/// <param name="schema">The Schema object to which the table is added.</param>
		/// <param name="userObjPrototype">The prototype for creating user objects from table rows.</param>
		protected Table(Schema schema, C1DataRow userObjPrototype) : base(schema, userObjPrototype)
		{
			// Every constructor runs Init, so the fields collection and design info exist before
			// any derived constructor body.
			Init();
		}

		/// <summary>
		/// Creates a Table object.
		/// </summary>
		/// <param name="schema">The Schema object to which the table is added.</param>
		protected Table(Schema schema) : base(schema)
		{
			Init();
		}

		/// <summary>
		/// Creates a Table object.
		/// </summary>
		protected Table()
		{
			Init();
		}

		private App.Data.Designer.DesignTimeInfo _dinfo;

		/// <summary>
		/// Gets the name of the table.
		/// </summary>
		public override string ToString()
		{
			return _name;
		}

		/// <summary>
		/// Gets the schema to which the table belongs.
		/// </summary>
		[Browsable(false), R("Table.Schema", "Gets the schema to which the table belongs."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), S("Schema")]
		public Schema Schema
		{
			get
			{
				return OwnerSchema;
			}
		}

		/// <summary>
		/// Gets or sets the name of the table.
		/// </summary>
		[XmlAttribute, R("Table.Name", "Gets or sets the name of the table."), S("Data")]
		public override string Name
		{
			get
			{
				return _name;
			}
			set
			{
				// Null is accepted as is; ToString then returns null.
				this._name = value;
				// Notified after the assignment so listeners read the new name.
				SchemaManager.OnTableChange(this);
			}
		}

		/// <summary>
		/// Gets the collection of table fields.
		/// </summary>
		[Browsable(false), R("Table.Fields", "Gets the collection of table fields."), S("Data")]
		public TableFieldCollection Fields
		{
			get
			{
				return _fields;
			}
		}

		/// <summary>
		/// Gets or sets a value specifying which field values participate in locating the database record for update.
		/// </summary>
		[XmlAttribute, DefaultValue(TableUpdateLocateModeEnum.PrimaryKeyAndChangedFields), R("Table.UpdateLocateMode", "Gets or sets a value specifying which field values participate in locating the database record for update."), S("Update")]
		public virtual TableUpdateLocateModeEnum UpdateLocateMode
		{
			get
			{
				return _updateLocateMode;
			}
			set
			{
				_updateLocateMode = value;
				// These update settings report a schema-wide change rather than a table change.
				SchemaManager.OnSchemaChange(OwnerSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value specifying how refresh after updating the database is done.
		/// </summary>
		[XmlAttribute, DefaultValue(TableUpdateRefreshModeEnum.IfPossible), R("Table.UpdateRefreshMode", "Gets or sets a value specifying how refresh after updating the database is done."), S("Update")]
		public virtual TableUpdateRefreshModeEnum UpdateRefreshMode
		{
			get
			{
				return _updateRefreshMode;
			}
			set
			{
				_updateRefreshMode = value;
				SchemaManager.OnSchemaChange(OwnerSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the absence of a record to delete in the database is interpreted as an error.
		/// </summary>
		[XmlAttribute, DefaultValue(true), R("Table.IgnoreDeleteError", "Gets or sets a value indicating whether the absence of a record to delete in the database is interpreted as an error."), S("Update")]
		public virtual bool IgnoreDeleteError
		{
			get
			{
				return _ignoreDeleteError;
			}
			set
			{
				_ignoreDeleteError = value;
				SchemaManager.OnSchemaChange(OwnerSchema);
			}
		}

		/// <summary>
		/// Gets the comma-delimited string which contains the names of table fields which act as a primary key certifying uniqueness of the table rows.
		/// </summary>
		public override string PrimaryKey
		{
			get
			{
				string names = "";
				// Keeps field order; with fields A and C marked as key this yields "A, C", and it
				// yields an empty string when none is marked.
				foreach (TableField field in _fields)
				{
					if (field.PrimaryKey)
					{
						if (names.Length > 0)
							names += ", ";
						names += field.Name;
					}
				}
				return names;
			}
		}

		// intialize object
		private void Init()
		{
			// Design info must point back at this table before the table can be registered with a
			// schema.
			_dinfo = new App.Data.Designer.DesignTimeInfo();
			_dinfo.Table = this;
			_fields = new TableFieldCollection(this);
			// Registration with the schema happens last, after the fields collection exists, so
			// anything reacting to the add sees a complete object. The parameterless constructor
			// leaves OwnerSchema unset and the table unregistered.
			if (OwnerSchema != null)
				OwnerSchema.Tables.Add(this);
		}

		// implements xml ISerializable
		internal protected virtual void AfterDeserialize(Schema schema)
		{
			// The owner schema is restored before the fields are visited, so each field's
			// AfterDeserialize can reach it through this table.
			OwnerSchema = schema;
			foreach (TableField f in _fields)
			{
				f.AfterDeserialize(this);
			}
		}
		
		/// <summary>
		/// Gets or sets design-time settings.
		/// </summary>
		[Browsable(false)]
		public App.Data.Designer.DesignTimeInfo DesignInfo
		{
			get
			{
				return _dinfo;
			}
			set
			{
				// Only position and size are copied into the existing object; the instance itself
				// and its Table back-reference are kept.
				_dinfo.Left = value.Left;
				_dinfo.Top = value.Top;
				_dinfo.Width = value.Width;
				_dinfo.Height = value.Height;
			}
		}
	}
}
