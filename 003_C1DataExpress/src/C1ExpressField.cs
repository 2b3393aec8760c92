/*
 * Maps one field of an express table onto the schema: it holds a TableViewField as its reference
 * field and reads and writes its settings through that view field's underlying table field.
 * DbTableName and DbFieldName choose the binding. For a composite table, the view field points at
 * a CompositeTableField that wraps a field of one of the composite's table views. For a plain
 * table, it points directly at a field of the schema table. CreateTableViewField or
 * AttachTableViewField must run before the Name setter and the other members that dereference
 * TableViewFieldRef.
 */
namespace C1.Data.Express 
{
	using System;
	using System.ComponentModel;
	using App.Data;
	using App.Data.Designer;
	using App.Data.SchemaObjects;

	public class C1ExpressField : Field
	{
		//-----------
		private C1ExpressTable _expressTable;
		/// <summary>
		/// Temporarily caches the db table name.
		/// </summary>
		private string _dbTableName = "";
		/// <summary>
		/// Temporarily caches the db field name of the db table
		/// </summary>
		private string _dbFieldName = "";
		/// <summary>
		/// caches the Express field Name
		/// </summary>
		private string _name = "";
		//-----------
		// constructor
		//-----------

		/// <summary>
		/// Creates an instance of C1ExpressField
		/// </summary>
		public C1ExpressField()
		{
			AllowSetRefField = true;
		}

		/// <summary>
		/// Creates an instance of C1ExpressField
		/// </summary>
		/// <param name="table"></param>
		public C1ExpressField(C1ExpressTable table)
		{
			AllowSetRefField = true;
			_expressTable = table;
			// The table must be non-null. The field adds itself to the table's Fields collection
			// here, which the parameterless constructor does not do.
			_expressTable.Fields.Add(this);
		}

		/// <returns>The Name of this Express field</returns>
		public override string ToString() {
			// A null Name gives an empty string, so callers always get a non-null result.
			if (Name != null)
				return Name;
			else
				return "";
		}
		//-----------
		// properties
		//-----------

		[Browsable(false)]
		public C1ExpressTable Table 
		{
			get
			{
				return _expressTable;
			}
		}

		public override bool Bound 
		{
			get
			{
				return true;
			}
		}
		
		internal void SetOwnerTable(C1ExpressTable et)
		{
			_expressTable = et;
		}

		/// <summary>
		/// Typed view of the base RefField; the cast throws if RefField holds any other kind of
		/// object.
		/// </summary>
		internal TableViewField TableViewFieldRef
		{
			get
			{
				return (TableViewField)RefField;
			}
			set
			{
				RefField = value;
			}
		}

		internal void CreateTableViewField()
		{
			// Creates a view field only when none is attached. It names the new view field
			// uniquely within the table view's fields, starting from the ExpressFieldPrefix
			// strings, and copies that name into _name so the Name property reports it.
			if (TableViewFieldRef == null) 
			{
				TableViewFieldRef = new TableViewField(_expressTable.TableView);
				TableViewFieldRef.Name = Schema.GetUniqueName(_expressTable.TableView.Fields, ExpressStrings.ExpressFieldPrefix + "_", ExpressStrings.ExpressFieldPrefix);
				_name = TableViewFieldRef.Name;
			}
		}

		internal void RemoveTableViewField()
		{
			// IndexOf returns -1 when the view field is not in the collection, and then nothing is
			// removed.
			int idx = _expressTable.TableView.Fields.IndexOf(TableViewFieldRef);
			if (idx > -1 ) _expressTable.TableView.Fields.RemoveAt(idx);
		}

		internal void AttachTableViewField(TableViewField newRefField)
		{
			// The current view field is taken out of the table view before the new one replaces
			// it, so the old one does not stay in the view's field list.
			RemoveTableViewField();
			TableViewFieldRef = newRefField;
			_name = newRefField.Name;
			// For a composite field, the cached names come from the view field it wraps: that view
			// field's table view name and table field name. For a plain field, the table name is
			// cleared because the getter derives it from the express table. When there is no table
			// field, the cached names keep their earlier values.
			if (newRefField.TableField is CompositeTableField)
			{
				TableViewField atField = ((CompositeTableField)newRefField.TableField).TableViewField;
				_dbTableName = atField.TableView.Name;
				_dbFieldName = atField.TableField.Name;
			}
			else if( newRefField.TableField != null )
			{
				_dbTableName = "";
				_dbFieldName = newRefField.TableField.Name;
			}
		}

		[Browsable(false)]
		public string DbTableName
		{
			get
			{
				// Composite tables report the cached name. Plain tables report the express table's
				// DbTableName only when DbFieldName has non-blank text, so a field whose
				// DbFieldName is all spaces reports an empty table name.
				if (_expressTable.IsComposite)
					return _dbTableName;
				else
				{
					if (DbFieldName.Trim().Length != 0)
						return _expressTable.DbTableName;
					else
						return "";
				}
			}
		
			set
			{
				// Assignments on plain tables are ignored. A name that matches one of the
				// composite's table views clears the field name and unbinds the field only if it
				// differs from the current name. An unknown name must pass NameRules.IsValidName,
				// and then it always clears the field name and unbinds the field.
				if (_expressTable.IsComposite)
				{
					bool tableexist = false;
					CompositeTable ct = (CompositeTable)_expressTable.TableView.Table;
					for (int i=0; i<ct.CompositeTableDef.TableViews.Count; i++)
					{
						if (ct.CompositeTableDef.TableViews[i].Name == value)
						{
							if (value != _dbTableName)
							{
								_dbTableName = value;
								_dbFieldName = "";
								// unbind the field from the underlying data.
								TableViewFieldRef.TableField = null;
							}
							tableexist = true;
							break;
						}
					}
					if (tableexist == false )
					{
						if (!NameRules.IsValidName(value))
							throw new Exception(ExpressStrings.InvalidTableNameMessage);
						_dbTableName = value;
						_dbFieldName = "";
						// unbind the field from the underlying data.
						TableViewFieldRef.TableField = null;
					}
				}
			}
		} // end of DbTableName
	
		[Browsable(false)]
		public string DbFieldName
		{
			get
			{
				return _dbFieldName;
			}

			set
			{
				if (_expressTable.IsComposite)
				{
					// Unbinding first means that any path which finds no match leaves the field
					// unbound.
					TableViewFieldRef.TableField = null;
					CompositeTable ct = (CompositeTable)_expressTable.Schema.Tables[_expressTable.SchemaTableName];
					// Returning here skips the assignment of _dbFieldName at the end, so the
					// cached name keeps its old value while the view field stays unbound.
					if (ct == null) return; // there is no underlying CompositeTable defined yet.
					for (int i=0; i<ct.Fields.Count; ++i)
					{
						CompositeTableField ctf = (CompositeTableField)ct.Fields[i];
						if (ctf.TableViewField == null) continue;
						TableViewField tvf = ctf.TableViewField;
						// An existing composite field is reused only when both its source field
						// name and its table view name match the requested pair.
						if (tvf.TableField.Name == value && tvf.TableView.Name == _dbTableName)
						{
							TableViewFieldRef.TableField = ctf;
							break;
						}
					}
					// A new composite field is created only when a db table name has been chosen
					// and no existing field matched. The requested field must exist in that table
					// view and must not be a hidden related field.
					if (_dbTableName.Length != 0 && TableViewFieldRef.TableField == null)
					{// bind to some new underlying data.
						TableView tv = ct.CompositeTableDef.TableViews[_dbTableName];
						if (tv == null) throw new Exception(ExpressStrings.InvalidDbTableNameMessage);
						if (tv.Fields[value] == null || C1DataSchemaManager.IsHiddenRelatedField(tv.Fields[value])) 
							throw new Exception(ExpressStrings.InvalidFieldNameMessage);
						CompositeTableField ctf = new CompositeTableField(ct);
						// The new composite field's name is made unique among the composite
						// table's fields, starting from the source field's name.
						ctf.Name = Schema.GetUniqueName(ct.Fields, tv.Fields[value].Name + "_", tv.Fields[value].Name);
						ctf.TableViewField = tv.Fields[value];
						TableViewFieldRef.TableField = ctf;
					}
					// A field that is still unbound throws only when the value is a valid name; a
					// value that NameRules rejects is left unbound without an error.
					if (TableViewFieldRef.TableField == null && NameRules.IsValidName(value))
						throw new Exception(ExpressStrings.InvalidFieldNameMessage);
				}
				else
				{
					// Plain tables bind straight to the schema table field of that name. A valid
					// name that is not found leaves the field unbound, and an invalid name throws.
					Table basetable = _expressTable.Schema.Tables[_expressTable.SchemaTableName];
					int idx = -1;
					if (basetable != null)
						idx = basetable.Fields.IndexOf(value);
					if (idx > -1)
					{
						TableViewFieldRef.TableField = basetable.Fields[value];
					}
					else if (!NameRules.IsValidName(value))
						throw new Exception(ExpressStrings.InvalidFieldNameMessage);
					else
						TableViewFieldRef.TableField = null;
				}
				// Reached only when nothing above threw, so a rejected value leaves the cached
				// name unchanged.
				_dbFieldName = value;
			}
		}

		[Browsable(true)]
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				// Without an owner table the assignment is silently ignored. Uniqueness is checked
				// case-insensitively against the trimmed value, but the untrimmed value is stored:
				// if a field named Price exists, setting " price " on another field throws.
				if (_expressTable == null) return;
				if (value.Trim().Length == 0) throw new Exception(ExpressStrings.EmptyFieldNameMessage);
				for (int i = 0; i < _expressTable.Fields.Count; i++)
				{
					if (string.Compare(_expressTable.Fields[i].Name, value.Trim(), true, System.Globalization.CultureInfo.InvariantCulture) == 0 && _expressTable.Fields[i] != this)
					{
						throw new Exception(ExpressStrings.FieldNameNotUniqueMessage);
					}
				}
				_name = value;
				// Also renames the view field, so TableViewFieldRef must already exist.
				TableViewFieldRef.Name = value;
			}
		}

		public override bool PrimaryKey
		{
			get
			{
				return base.PrimaryKey;
			}
			set
			{
				// The value goes only to the bound table field while the getter reads the base, so
				// nothing is stored when the field is unbound.
				if (TableViewFieldRef.TableField != null)
					TableViewFieldRef.TableField.PrimaryKey = value;
			}
		}

		[DefaultValue(false)]
		public override bool ReadOnly
		{
			get
			{
				return base.ReadOnly;
			}
			set
			{
				// The base always keeps the value; the table field receives it only when one is
				// bound. ReadOnlyUnlessNew follows the same rule.
				base.ReadOnly = value;
				if (TableViewFieldRef.TableField != null)
					TableViewFieldRef.TableField.ReadOnly = value;
			}
		}

		[DefaultValue(false)]
		public override bool ReadOnlyUnlessNew
		{
			get
			{
				return base.ReadOnlyUnlessNew;
			}
			set
			{
				base.ReadOnlyUnlessNew = value;
				if (TableViewFieldRef.TableField != null)
					TableViewFieldRef.TableField.ReadOnlyUnlessNew = value;
			}
		}

		[DefaultValue(false)]
		public bool DataSourceReadOnly
		{
			get
			{
				// The DbTableField cast gives null when the field is unbound or bound to a field
				// of another type. In that case this property and the ones below return defaults
				// and ignore assignments.
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return false;
				return dbField.DataSourceReadOnly ;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.DataSourceReadOnly = value;
			}
		}

		public override AutoIncrementEnum AutoIncrement
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return AutoIncrementEnum.None;
				return dbField.AutoIncrement;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.AutoIncrement = value;
			}
		}

		public override long AutoIncrementSeed
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				// Defaults when no DbTableField is bound: seed and step are 1, NativeDbType is -1,
				// UpdateLocate and UpdateRefresh are true, UpdateSet is Auto, and the rest are
				// false, zero or empty.
				if (dbField == null) return 1;
				return dbField.AutoIncrementSeed;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.AutoIncrementSeed = value;
			}
		}

		public override string AutoIncrementSequenceName
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return "";
				return dbField.AutoIncrementSequenceName;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.AutoIncrementSequenceName = value;
			}
		}
	
		public override long AutoIncrementStep
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return 1;
				return dbField.AutoIncrementStep;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.AutoIncrementStep = value;
			}
		}

		public override bool Unique
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return false;
				return dbField.Unique;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.Unique = value;
			}
		}

		public override int MaxLength
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return 0;
				return dbField.MaxLength;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.MaxLength = value;
			}
		}

		public override byte Precision
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return 0;
				return dbField.Precision;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.Precision = value;
			}
		}

		public override byte Scale
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return 0;
				return dbField.Scale;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.Scale = value;
			}
		}
		 
		[TypeConverter(typeof(App.Data.Designer.FieldNativeDBTypeConverter))]
		public override int NativeDbType
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return -1;
				return dbField.NativeDbType;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.NativeDbType = value;
			}
		}

		[DefaultValue(false)]
		public bool UpdateIgnore
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return false;
				return dbField.UpdateIgnore ;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.UpdateIgnore = value;
			}
		}

		[DefaultValue(true)]
		public bool UpdateLocate
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return true;
				return dbField.UpdateLocate ;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return ;
				dbField.UpdateLocate = value;
			}
		}
	
		[DefaultValue(true)]
		public bool UpdateRefresh
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return true;
				return dbField.UpdateRefresh ;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return;
				dbField.UpdateRefresh = value;
			}
		}

		[DefaultValue(FieldUpdateSetModeEnum.Auto)]
		public FieldUpdateSetModeEnum UpdateSet
		{
			get
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return FieldUpdateSetModeEnum.Auto;
				return dbField.UpdateSet ;
			}
			set
			{
				DbTableField dbField = TableViewFieldRef.TableField as DbTableField;
				if (dbField == null) return ;
				dbField.UpdateSet = value;
			}
		}

		/// <summary>
		/// Declared without override, so it hides the base member. It only forwards to the base,
		/// adding the designer editor attribute.
		/// </summary>
		[Editor("C1.Data.Express.Designers.C1ExpressFieldTypeEditor, C1.Data.Design", typeof(System.Drawing.Design.UITypeEditor))]
		public string DataType
		{
			get
			{
				return base.DataType;
			}
			set
			{
				base.DataType = value;
			}
		}

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public Connection Connection
		{
			get 
			{
				// Null when the field is not bound to a table field.
				if ( TableViewFieldRef.TableField == null )
					return null;
				return TableViewFieldRef.TableField.Connection;
			}
		}
	} // end of class C1ExpressField
} // end of outer namespace
