using System;
using System.Data;
using System.IO;
using System.Globalization;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Drawing.Design;
using CultureInfo = System.Globalization.CultureInfo;
using C1.Util.Localization;
using C1.Util.Xml.Serialization;

namespace App.Data.SchemaObjects
{
	#region Field

	public abstract class Field
	{
		// mAllowSetRefField = true means that properties of this field may overwrite properties of the _mRefField field
		// if any
		private BaseTable		_mBaseTable;
		private Schema			_mSchema;
		private Field			_mRefField;
		private bool			_mAllowSetRefField;
		private string			_mName					= "";
		private Type			_mType					= null;
		private int				_mNativeDbType			= -1;
		private string			_mCaption				= "";
		private bool			_mAllowDBNull			= true;
		private bool			_mUnique				= false;
		private AutoIncrementEnum			_mAutoIncrement			= AutoIncrementEnum.None;
		private long			_mAutoIncrementSeed		= 1;
		private long			_mAutoIncrementStep		= 1;
		private string			_mAutoIncrementSequenceName = "";
		private int				_mMaxLength				= 0;
		private byte			_mPrecision				= 0;
		private byte			_mScale					= 0;
		private object			_mDefaultValue;
		private bool			_mReadOnly				= false;
		private bool			_mReadOnlyUnlessNew		= false;
		private FieldCalculationCollection	_mCalculations	= new FieldCalculationCollection();
		private ConstraintCollection		_mConstraints	= new ConstraintCollection();

		private YesNoDefaultEnum 			_mConvertNullToEmpty		= YesNoDefaultEnum.Default;
		private YesNoDefaultEnum			_mConvertEmptyToNull		= YesNoDefaultEnum.Default;

		/// <summary>
		/// Initializes a new instance of the Field class with the specified table. (For inheritors of the class.)
		/// </summary>
		protected Field(BaseTable table)
		{
			_mBaseTable = table;
		}

		/// <summary>
		/// Initializes a new instance of the Field class. (For inheritors of the class.)
		/// </summary>
		protected Field()
		{
			
		}

		/// <summary>
		/// Returns the field name unmodified by the [Bound] property.
		/// </summary>
		public override string ToString()
		{
			return _mName;
		}

		[EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public abstract bool Bound { get; }
		
		/// <summary>
		/// This returns the first calculation entry, or the referenced field's entry while settings
		/// pass to it. With create true, an empty collection first gets a blank entry, so the
		/// result is never null. With create false, an empty collection gives null. Only index 0 is
		/// used by the single-value Calculation* properties.
		/// </summary>
		private FieldCalculationInfo GetFieldCalculationInfo(bool create)
		{
			if (_mAllowSetRefField && _mRefField != null)
				return _mRefField.GetFieldCalculationInfo(create);

			if (_mCalculations.Count == 0)
			{
				if (create)
					_mCalculations.Add(new FieldCalculationInfo());
				else
					return null;
			}

			return _mCalculations[0];
		}
		
		/// <summary>
		/// This works the same as GetFieldCalculationInfo, but for the first constraint entry.
		/// </summary>
		private ConstraintInfo GetConstraintInfo(bool create)
		{
			if (_mAllowSetRefField && _mRefField != null)
				return _mRefField.GetConstraintInfo(create);

			if (_mConstraints.Count == 0)
			{
				if (create)
					_mConstraints.Add(new ConstraintInfo());
				else
					return null;
			}

			return _mConstraints[0];
		}
		
		/// <summary>
		/// This drops the single entry again when every part of it is blank or false. The setters
		/// create an entry on demand, and this step keeps clearing a value from leaving an empty
		/// entry behind. It only acts when exactly one entry exists, so entries added through the
		/// Calculations collection are kept.
		/// </summary>
		private void RemoveCalculation()
		{
			if (_mCalculations.Count == 1)
			{
				FieldCalculationInfo FieldCalculation = _mCalculations[0];
				if ((FieldCalculation.Expression == null || FieldCalculation.Expression.Trim().Length == 0) &&
				    (FieldCalculation.Condition == null || FieldCalculation.Condition.Trim().Length == 0) &&
				    (FieldCalculation.FireEvent == false))
				{
					_mCalculations.RemoveAt(0);
				}
			}
		}
		
		/// <summary>
		/// This is the same cleanup as RemoveCalculation, for a constraint whose expression,
		/// condition and error text are all blank.
		/// </summary>
		private void RemoveConstraint()
		{
			if (_mConstraints.Count == 1)
			{
				ConstraintInfo Constraint = _mConstraints[0];
				if ((Constraint.Expression == null || Constraint.Expression.Trim().Length == 0) &&
					(Constraint.Condition == null || Constraint.Condition.Trim().Length == 0) &&
					(Constraint.ErrorDescription == null || Constraint.ErrorDescription.Trim().Length == 0))
				{
					_mConstraints.RemoveAt(0);
				}
			}
		}

		/// <summary>
		/// Gets or sets the name of the field.
		/// </summary>
		[XmlAttribute]
		[C1Description("Field.Name", "Gets or sets the name of the field."), C1Category("Data")]
		[Browsable(false)]
		public string Name
		{
			get 
			{
				return(_mName);
			}
			set 
			{
				// The name is always stored locally as well as forwarded, so ToString shows the
				// new name even when a referenced field is present.
				if (_mAllowSetRefField && _mRefField != null)
				{
					_mRefField.Name = value;
				}
				_mName = value;
				SchemaManager.OnFieldChanged(this);
			}
		}

		/// <summary>
		/// Gets or sets the type of field data.
		/// </summary>
		[Browsable(false), C1Description("Field.Type", "Gets or sets the type of field data."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Category("Data")]
		public Type Type
		{
			// A field with a referenced field always reports that field's type, whether or not
			// AllowSetRefField is set.
			get 
			{ 
				if (_mRefField == null)
					return _mType;
				else
					return _mRefField.Type;
			}
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
				{
					_mRefField.Type = value;
				}
				// The local type is stored only when there is no referenced field. Otherwise the
				// value is either forwarded or ignored.
				if (_mRefField == null)
				{
					_mType = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}

		/// <summary>
		/// Gets or sets the type of field data.
		/// </summary>
		[Editor(typeof(App.Data.Designer.FieldTypeEditor),typeof(UITypeEditor)), XmlAttribute()]
		[EditorBrowsable(EditorBrowsableState.Advanced), C1Description("Field.Type", "Gets or sets the type of field data."), C1Category("Data")]
		public string DataType
		{
			get { return FieldTypes.DotNetFieldTypes.GetTypeNameForObject(Type); }
			set 
			{
				object FieldType = FieldTypes.DotNetFieldTypes.GetTypeObjectByName(value);
				
				// An unknown type name sets Type to null. This goes through the Type setter, so
				// reference-field forwarding and change notification still apply.
				Type = (FieldType == null) ? null: (Type)FieldType;
			}
		}

		/// <summary>
		/// Gets or sets the field data type as a native data type of the underlying database.
		/// </summary>
		[DefaultValue(typeof(string), "Variant")]
		[XmlAttribute()]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public virtual string OleDbDataType
		{
			get 
			{
				// A native type code that is not an OleDbType member, including the default -1, is
				// shown as "Variant". This matches the DefaultValue attribute, so such fields are
				// left out of the XML.
				if (!Enum.IsDefined(typeof(System.Data.OleDb.OleDbType), _mNativeDbType))
					return "Variant";
					
				return(FieldTypes.OleDBFieldTypes.GetTypeNameForObject(
							(System.Data.OleDb.OleDbType) Enum.ToObject(typeof(System.Data.OleDb.OleDbType), _mNativeDbType)));
			}
			set 
			{
				object OleDbFieldType = FieldTypes.OleDBFieldTypes.GetTypeObjectByName(value);
				
				// A name the OleDb type table does not know is stored as -1, which reads back as
				// "Variant".
				_mNativeDbType = (OleDbFieldType == null) ? -1 : (int)((System.Data.OleDb.OleDbType)OleDbFieldType);
			}
		}

		/// <summary>
		/// Gets or sets the field data type as a native data type of the underlying database.
		/// </summary>
		[TypeConverter(typeof(App.Data.Designer.FieldNativeDBTypeConverter))]
		[XmlAttribute()]
		[DefaultValue(-1), C1Category("Misc")]
		[C1Description("Field.NativeDbType", "Gets or sets the field data type as a native data type of the underlying database.")]
		public virtual int NativeDbType
		{
			get {return _mNativeDbType;}
			set {_mNativeDbType = value;}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the field belongs to the table’s primary key.
		/// </summary>
		[DefaultValue(false)]
		[XmlAttribute()]
		[C1Description("Field.PrimaryKey", "Gets or sets a value indicating whether the field belongs to the table’s primary key."), C1Category("Data")]
		public virtual bool PrimaryKey
		{
			get 
			{ 
				// The base class keeps no primary-key value of its own. Without a forwarding
				// reference field it is always false, and TableField overrides this to store its
				// own value.
				if (_mAllowSetRefField && _mRefField != null)
					return _mRefField.PrimaryKey;
				else
					return false;
			}
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
				{
					_mRefField.PrimaryKey = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the caption of the field.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(typeof(string), "")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[Browsable(false)]
		public string Caption
		{
			get { return(_mCaption); }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.Caption = value;
				_mCaption = value;
				SchemaManager.OnStructureChanged(_mSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether null or empty string values are allowed in this field.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(true), C1Category("Data")]
		[C1Description("Field.AllowDbNull", "Gets or sets a value indicating whether null or empty string values are allowed in this field.")]
		virtual public bool AllowDbNull
		{
			get { return (_mAllowSetRefField && _mRefField != null) ? _mRefField.AllowDbNull : _mAllowDBNull; }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.AllowDbNull = value;
				_mAllowDBNull = value;
				SchemaManager.OnStructureChanged(_mSchema);
			}
		}
		
		/// <summary>
		/// Gets the effective value of the AllowDbNull property at run time.
		/// </summary>
		[C1Description("Field.EffectiveAllowDbNull", "Gets the effective value of the AllowDbNull property at run time.")]
		[Browsable(false), C1Category("Misc")]
		public bool EffectiveAllowDbNull
		{
			get
			{
				// A referenced field that forbids nulls overrides a local AllowDbNull of true. The
				// reference is followed even when AllowSetRefField is false.
				if (_mRefField != null && !_mRefField.EffectiveAllowDbNull)
					return false;
				else
					return AllowDbNull;
			}
		}
		/// <summary>
		/// Gets or sets a value indicating whether the values of this field in each row must be unique.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(false), C1Category("Data")]
		[C1Description("Field.Unique", "Gets or sets a value indicating whether the values of this field in each row must be unique.")]
		virtual public bool Unique
		{
			get { return (_mRefField == null) ? _mUnique : _mRefField.Unique; }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.Unique = value;
				// This has the same rule as Type: a local value is stored and notified only
				// without a referenced field. The same holds for AutoIncrement, Seed, Step,
				// SequenceName, MaxLength, Precision and Scale.
				if (_mRefField == null)
				{
					_mUnique = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}
		
		/// <summary>
		/// Gets or sets a value indicating whether the field automatically receives an incremented value for a new row added to the table.
		/// </summary>
		[XmlAttribute()]
		[C1Description("Field.AutoIncrement", "Gets or sets a value indicating whether the field automatically receives an incremented value for a new row added to the table.")]
		[DefaultValue(AutoIncrementEnum.None), C1Category("Data")]
		virtual public AutoIncrementEnum AutoIncrement
		{
			get { return (_mRefField == null) ? _mAutoIncrement : _mRefField.AutoIncrement; }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.AutoIncrement = value;
				if (_mRefField == null)
				{
					_mAutoIncrement = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the starting value for a field with AutoIncrement value other than None.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(1L), C1Category("Data")]
		[C1Description("Field.AutoIncrementSeed", "Gets or sets the starting value for a field with AutoIncrement value other than None.")]
		virtual public long AutoIncrementSeed
		{
			// With ClientAndServer auto-increment and no referenced field, the getter reports -1
			// whatever seed is stored. The stored seed is kept and comes back if the mode changes.
			get 
			{ 
				if (_mRefField != null)
					return _mRefField.AutoIncrementSeed;
				else if (_mAutoIncrement == AutoIncrementEnum.ClientAndServer)
					return -1;
				else
					return _mAutoIncrementSeed;
			}
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.AutoIncrementSeed = value;
				if (_mRefField == null)
				{
					_mAutoIncrementSeed = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the name of a sequence database object used (with Oracle) for autoincrement on the server.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(typeof(string), "")]
		[C1Description("Field.AutoIncrementSequenceName", "Gets or sets the name of a sequence database object used (with Oracle) for autoincrement on the server."), C1Category("Data")]
		public virtual string AutoIncrementSequenceName
		{
			get { return (_mRefField != null) ? _mRefField.AutoIncrementSequenceName : _mAutoIncrementSequenceName; }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.AutoIncrementSequenceName = value;
				if (_mRefField == null)
				{
					_mAutoIncrementSequenceName = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the increment for a field with AutoIncrement value other than None.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(1L), C1Category("Data")]
		[C1Description("Field.AutoIncrementStep", "Gets or sets the increment for a field with AutoIncrement value other than None.")]
		virtual public long AutoIncrementStep
		{
			// This follows the seed rule: ClientAndServer reports a step of -1 and keeps the
			// stored step.
			get { return (_mRefField != null) ? _mRefField.AutoIncrementStep : ((_mAutoIncrement == AutoIncrementEnum.ClientAndServer) ? -1 : _mAutoIncrementStep); }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.AutoIncrementStep = value;
				if (_mRefField == null)
				{
					_mAutoIncrementStep = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the maximum length of a string field, in characters.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(0), C1Category("Misc")]
		[C1Description("Field.MaxLength", "Gets or sets the maximum length of a string field, in characters.")]
		virtual public int MaxLength
		{
			get { return (_mRefField == null) ? _mMaxLength : _mRefField.MaxLength; }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.MaxLength = value;
				if (_mRefField == null)
				{
					_mMaxLength = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the maximum number of digits used to represent the field value. 
		/// </summary>
		[XmlAttribute()]
		[DefaultValue((byte) 0), C1Category("Misc")]
		[C1Description("Field.Precision", "Gets or sets the maximum number of digits used to represent the field value.")]
		virtual public byte Precision
		{
			get { return (_mRefField == null) ? _mPrecision : _mRefField.Precision; }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.Precision = value;
				if (_mRefField == null)
				{
					_mPrecision = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the number of decimal places to in the field value. 
		/// </summary>
		[XmlAttribute()]
		[DefaultValue((byte) 0), C1Category("Misc")]
		[C1Description("Field.Scale", "Gets or sets the number of decimal places to in the field value.")]
		virtual public byte Scale
		{
			get { return (_mRefField == null) ? _mScale : _mRefField.Scale; }
			set 
			{
				if (_mAllowSetRefField && _mRefField != null) 
					_mRefField.Scale = value;
				if (_mRefField == null)
				{
					_mScale = value;
					SchemaManager.OnStructureChanged(_mSchema);
				}
			}
		}

		/// <summary>
		/// Gets or sets the default value for the field when creating new rows. 
		/// </summary>
		[DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
		[TypeConverter(typeof(StringConverter))]
		[C1Description("Field.DefaultValue", "Gets or sets the default value for the field when creating new rows."), C1Category("Data")]
		public object DefaultValue
		{
			get
			{
				if (_mAllowSetRefField && _mRefField != null)
				{
					return(_mRefField.DefaultValue);
				}
				else
				{
					// The stored default is converted to the field type when it is read, and the
					// converted value is written back. If conversion fails, the default is dropped
					// to null for good. For example, the string "12" on an Int32 field becomes 12,
					// while "abc" becomes null.
					if (_mType != null && _mDefaultValue != null)
					{
						if (_mDefaultValue.GetType() != _mType)
						{
							try
							{
								bool bIsCorrected = false;
								// A string-to-TimeSpan conversion needs TimeSpan.Parse because
								// Convert.ChangeType cannot produce a TimeSpan from a string. For
								// example, "01:30:00" becomes 1 hour 30 minutes.
								if (_mDefaultValue.GetType() == typeof(string) && _mType == typeof(TimeSpan) )
								{
									_mDefaultValue = TimeSpan.Parse((string) _mDefaultValue);
									bIsCorrected = true;
								}

								if( !bIsCorrected )
									_mDefaultValue = System.Convert.ChangeType(_mDefaultValue, _mType, 
																			CultureInfo.InvariantCulture);
							}
							catch
							{
								_mDefaultValue = null;
							}
						}
					}
					return _mDefaultValue;
				}
			}
			set 
			{ 
				if (_mAllowSetRefField && _mRefField != null)
				{
					_mRefField.DefaultValue = value;
				}
				_mDefaultValue = value;
				SchemaManager.OnStructureChanged(_mSchema); 
			} 
		}

		[EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		[XmlAttribute]
		[DefaultValue(typeof(string), "")]
		public string DefaultValueString
		{
			get
			{
				// This reads the local default value even when DefaultValue would return the
				// referenced field's value.
				if (_mDefaultValue == null)
					return "";
					
				return _mDefaultValue.ToString();
			}
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
				{
					_mRefField.DefaultValue = value;
				}
				
				// An empty value clears the default and returns early. No structure-change
				// notification is raised on this path, or on any path through this setter.
				if (ExpressionUtil.IsEmpty(value))
				{
					_mDefaultValue = null;
					return;
				}
				else
					_mDefaultValue = value;

				// Reading DefaultValue here converts the string to the field type right away. A
				// bad string is therefore cleared to null when it is set, not later.
				if(_mType != null)
					_mDefaultValue = DefaultValue;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[Browsable(false)]
		public virtual App.Data.Connection Connection
		{
			get { return null; }
		}

		protected internal virtual TableViewField TargetDEntityField
		{
			get { return null; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether modifications to field values are allowed.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(false), C1Category("Data")]
		[C1Description("Field.ReadOnly", "Gets or sets a value indicating whether modifications to field values are allowed.")]
		virtual public bool ReadOnly
		{
			get 
			{ 
				if (_mAllowSetRefField && _mRefField != null)
					return _mRefField.ReadOnly; 
				else
					return _mReadOnly; 
			}
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.ReadOnly = value;
				_mReadOnly = value;
				SchemaManager.OnStructureChanged(_mSchema);
			}
		}
			
		/// <summary>
		/// Gets the effective value of the ReadOnly property at run time.
		/// </summary>
		[Browsable(false), C1Category("Misc")]
		[C1Description("Field.EffectiveReadOnly", "Gets the effective value of the ReadOnly property at run time.")]
		virtual public bool EffectiveReadOnly
		{
			get { return ReadOnly || _mBaseTable.EffectiveReadOnly; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether modifications to field values are allowed only in newly added rows.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(false), C1Category("Data")]
		[C1Description("Field.ReadOnlyUnlessNew", "Gets or sets a value indicating whether modifications to field values are allowed only in newly added rows.")]
		virtual public bool ReadOnlyUnlessNew
		{
			get 
			{
				if (_mAllowSetRefField && _mRefField != null)
					return _mRefField.ReadOnlyUnlessNew;
				else
					return _mReadOnlyUnlessNew;
			}
			set 
			{
				if (_mAllowSetRefField && _mRefField != null)
				{
					_mRefField.ReadOnlyUnlessNew = value;
				}
				_mReadOnlyUnlessNew = value; 
				SchemaManager.OnStructureChanged(_mSchema); 
			}
		}

		/// <summary>
		/// Gets the effective value of the ReadOnlyUnlessNew property at run time.
		/// </summary>
		[Browsable(false), C1Category("Misc")]
		[C1Description("Field.EffectiveReadOnlyUnlessNew", "Gets the effective value of the ReadOnlyUnlessNew property at run time.")]
		virtual public bool EffectiveReadOnlyUnlessNew
		{
			// This reads the local read-only-unless-new value, not the ReadOnlyUnlessNew property.
			// When the field passes settings to its referenced field, the referenced field's flag
			// is left out here.
			get { return EffectiveReadOnly || _mReadOnlyUnlessNew; }
		}
		
		/// <summary>
		/// Gets or sets the expression producing the result of a calculation.
		/// </summary>
		[DefaultValue(typeof(string), ""), C1Category("Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Description("Field.CalculationExpression", "Gets or sets the expression producing the result of a calculation.")]
		public string CalculationExpression
		{
			get 
			{ 
				return (GetFieldCalculationInfo(false) == null) ? "" : GetFieldCalculationInfo(false).Expression;
			}
			set
			{
				// When settings pass to the referenced field, this call sets the expression there.
				// The next line then reaches the same referenced entry again through
				// GetFieldCalculationInfo, so the value is written twice to the same place.
				if (_mAllowSetRefField && _mRefField != null)
				{
					_mRefField.CalculationExpression = value;
				}
				this.GetFieldCalculationInfo(true).Expression = value;
				RemoveCalculation();
				SchemaManager.OnStructureChanged(_mSchema); 
			}
		}

		/// <summary>
		/// Gets or sets an optional boolean expression defining applicability of a calculation.
		/// </summary>
		[C1Description("Field.CalculationCondition", "Gets or sets an optional boolean expression defining applicability of a calculation."), C1Category("Data")]
		[DefaultValue(typeof(string), ""), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string CalculationCondition
		{
			get 
			{ 
				return (GetFieldCalculationInfo(false) == null) ? "" : GetFieldCalculationInfo(false).Condition;
			}
			set
			{
				// There is no explicit forward to the referenced field here.
				// GetFieldCalculationInfo already returns the referenced field's entry when
				// settings pass to it.
				this.GetFieldCalculationInfo(true).Condition = value;
				RemoveCalculation();
				SchemaManager.OnStructureChanged(_mSchema); 
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether calculation triggers the same events as field modification by the user. 
		/// </summary>
		[C1Description("Field.CalculationFireEvent", "Gets or sets a value indicating whether calculation triggers the same events as field modification by the user."), C1Category("Data")]
		[Browsable(false), DefaultValue(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool CalculationFireEvent
		{
			get 
			{ 
				return (GetFieldCalculationInfo(false) == null) ? false : GetFieldCalculationInfo(false).FireEvent;
			}
			set
			{
				this.GetFieldCalculationInfo(true).FireEvent = value;
				RemoveCalculation();
				SchemaManager.OnStructureChanged(_mSchema); 
			}
		}

		/// <summary>
		/// Gets or sets the boolean expression used to test a constraint.
		/// </summary>
		[C1Description("Field.ConstraintExpression", "Gets or sets the boolean expression used to test a constraint."), C1Category("Data")]
		[DefaultValue(typeof(string), "")]
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string ConstraintExpression
		{
			get 
			{ 
				return (GetConstraintInfo(false) == null) ? "" : GetConstraintInfo(false).Expression;
			}
			set
			{
				this.GetConstraintInfo(true).Expression = value;
				RemoveConstraint();
				SchemaManager.OnStructureChanged(_mSchema); 
			}
		}

		/// <summary>
		/// Gets or sets an optional boolean expression defining applicability of a constraint.
		/// </summary>
		[C1Description("Field.ConstraintCondition", "Gets or sets an optional boolean expression defining applicability of a constraint.")]
		[DefaultValue(typeof(string), "")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), C1Category("Data")]
		[Browsable(false)]
		public string ConstraintCondition
		{
			get 
			{ 
				return (GetConstraintInfo(false) == null) ? "" : GetConstraintInfo(false).Condition;
			}
			set
			{
				this.GetConstraintInfo(true).Condition = value;
				RemoveConstraint();
				SchemaManager.OnStructureChanged(_mSchema); 
			}
		}

		/// <summary>
		/// Gets or sets the string used as the error description in the exception thrown when a constraint is not satisfied.
		/// </summary>
		[C1Description("Field.ConstraintErrorDescription", "Gets or sets the string used as the error description in the exception thrown when a constraint is not satisfied.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DefaultValue(typeof(string), ""), C1Category("Data")]
		[Browsable(false)]
		public string ConstraintErrorDescription
		{
			get 
			{ 
				return (GetConstraintInfo(false) == null) ? "" : GetConstraintInfo(false).ErrorDescription;
			}
			set
			{
				this.GetConstraintInfo(true).ErrorDescription = value;
				RemoveConstraint();
				SchemaManager.OnStructureChanged(_mSchema); 
			}
		}

		/// <summary>
		/// Gets the collection of field constraints, ConstraintInfo objects. 
		/// </summary>
		[Editor(typeof(App.Data.Designer.ConstraintCollectionEditor),typeof(UITypeEditor)), C1Category("Data")]
		[C1Description("Field.Constraints", "Gets the collection of field constraints, ConstraintInfo objects.")]
		[CollectionElementType(typeof(ConstraintInfo))]
		public ConstraintCollection Constraints
		{
			get 
			{ 
				if (_mAllowSetRefField && _mRefField != null)
					return  _mRefField.Constraints;
				else
					return _mConstraints;
			}
		}

		/// <summary>
		/// Gets the collection of field calculations, FieldCalculationInfo objects.
		/// </summary>
		[Editor(typeof(App.Data.Designer.CalculationCollectionEditor),typeof(UITypeEditor))]
		[CollectionElementType(typeof(FieldCalculationInfo))]
		[C1Category("Data")]
		[C1Description("Field.Calculations", "Gets the collection of field calculations, FieldCalculationInfo objects.")]
		public FieldCalculationCollection Calculations
		{
			get 
			{ 
				if (_mAllowSetRefField && _mRefField != null)
					return  _mRefField.Calculations;
				else
					return _mCalculations;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether DbNull values of a string field are returned as empty strings.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(YesNoDefaultEnum.Default), C1Category("Data")]
		[C1Description("Field.ConvertNullToEmpty", "Gets or sets a value indicating whether DbNull values of a string field are returned as empty strings.")]
		public virtual YesNoDefaultEnum ConvertNullToEmpty
		{
			get 
			{
				if (_mAllowSetRefField && _mRefField != null)
					return _mRefField.ConvertNullToEmpty;
				else
					return	_mConvertNullToEmpty;
			}
			set
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.ConvertNullToEmpty = value;
				_mConvertNullToEmpty = value;
				SchemaManager.OnStructureChanged(_mSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether empty strings are stored as DbNull values.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(YesNoDefaultEnum.Default), C1Category("Data")]
		[C1Description("Field.ConvertEmptyToNull", "Gets or sets a value indicating whether empty strings are stored as DbNull values.")]
		public virtual YesNoDefaultEnum ConvertEmptyToNull
		{
			get 
			{
				if (_mAllowSetRefField && _mRefField != null)
					return _mRefField.ConvertEmptyToNull;
				else
					return	_mConvertEmptyToNull;
			}
			set
			{
				if (_mAllowSetRefField && _mRefField != null)
					_mRefField.ConvertEmptyToNull = value;
				_mConvertEmptyToNull = value;
				SchemaManager.OnStructureChanged(_mSchema);
			}
		}
		/// <summary>
		/// Gets or sets the owner schema
		/// </summary>
		internal Schema OwnerSchema
		{
			get { return _mSchema; }
			set { _mSchema = value; }
		}

		/// <summary>
		/// Gets or sets the owner base table
		/// </summary>
		internal BaseTable OwnerTable
		{
			get { return _mBaseTable; }
			set { _mBaseTable = value; }
		}

		/// <summary>
		/// Gets or sets the refField
		/// </summary>
		protected Field RefField
		{
			set { _mRefField = value; }
			get { return _mRefField; }
		}

		/// <summary>
		/// Gets or sets whether to allow to reset refField or not
		/// </summary>
		protected bool AllowSetRefField
		{
			set { _mAllowSetRefField = value; }
			get { return _mAllowSetRefField; }
		}
	}

	#endregion

	#region TableField

	public abstract class TableField : Field
	{
		private Table _mTable;

		private bool _mPrimary = false;

		/// <summary>
		/// Initializes a new instance of the TableField class with the specified table. (For compatibility with serialization.)
		/// </summary>
		protected TableField(Table table) : base(table)
		{
			SetTargetDEntity(table);
		}
 
		/// <summary>
		/// Initializes a new instance of the TableField class. (For inheritors of the class.)
		/// </summary>
		protected TableField()
		{
		}
 
		/// <summary>
		/// Initializes a new instance of the TableField class with the specified table and field name.
		/// </summary>
		internal TableField(Table table, string fieldName) : base(table)
		{
			this.Name = fieldName;
			SetTargetDEntity(table);
		}

		/// <summary>
		/// This does not set the base OwnerTable; only the base constructor does. SetOwnerTable
		/// keeps both in step.
		/// </summary>
		private void SetTargetDEntity(Table newVal)
		{
			_mTable = newVal;
			if (_mTable != null)
			{
				OwnerSchema = _mTable.Schema;
				_mTable.Fields.Add(this);
			}
		}

		/// <summary>
		/// Gets the table to which the field belongs.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Description("TableField.Table", "Gets the table to which the field belongs."), C1Category("Data")]
		public Table Table
		{
			get {return(_mTable);}
		}
		
		/// <summary>
		/// Unlike SetTargetDEntity, this does not add the field to the table's Fields collection.
		/// Callers add the field themselves, as CloneForTable does.
		/// </summary>
		internal void SetOwnerTable(Table newVal)
		{
			_mTable = newVal;
			OwnerTable = _mTable;
			if (_mTable != null)
				OwnerSchema = _mTable.Schema;
		}

		/// <summary>
		/// The clone is a deep copy made by XML serialization. Only members that serialize are
		/// carried over, so references such as owner table and schema must be set again through
		/// AfterDeserialize. The clone is added to newParent; the source field stays on its own
		/// table.
		/// </summary>
		internal TableField CloneForTable(Table newParent)
		{
			MemoryStream ms = new MemoryStream();
			C1.Util.Xml.Serialization.Serializer s = new C1.Util.Xml.Serialization.Serializer();
			
			System.Xml.XmlTextWriter xmlTextWriter;
			s.Serialize(ms, this, null, out xmlTextWriter);//serialized
			
			Type t = this.GetType();
			// The stream is rewound so deserialization reads the XML that was just written.
			ms.Position = 0;
			object tf = s.Deserialize(ms, t);
			TableField clonedTable = (TableField)tf;

			xmlTextWriter.Close();
			
			// The owner table and schema are set before the clone is added, so the clone is fully
			// attached once it appears in the collection.
			clonedTable.AfterDeserialize(newParent);  
			newParent.Fields.Add(clonedTable);
	
			return clonedTable;
		}

		/// <summary>
		/// Returns the field name with its parent table name unmodified by the [Bound] property.
		/// </summary>
		public override string ToString()
		{
			if (_mTable != null)
				return(_mTable.Name + "." + this.Name);
			else
				return(this.Name);
		}

		protected internal virtual void AfterDeserialize(Table entity)
		{
			SetOwnerTable(entity);
		}

		/// <summary>
		/// Gets or sets a value indicating whether the field belongs to the table’s primary key.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(false)]
		public override bool PrimaryKey
		{
			// The primary key is stored locally even when forwarding is on, and the value is
			// always read back from the local store.
			get { return _mPrimary;	}
			set 
			{ 
				if (AllowSetRefField && RefField != null)
				{
					RefField.PrimaryKey = value; 
				}
				_mPrimary = value;
				SchemaManager.OnFieldStructureChanged(this);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether null or empty string values are allowed in this field.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		override public bool AllowDbNull
		{
			// A primary-key field never allows nulls, whatever value is stored. The stored value
			// is kept and comes back when PrimaryKey is cleared.
			get { return (PrimaryKey) ? false : base.AllowDbNull; }
			set { base.AllowDbNull = value; }
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[Browsable(false)]
		public override App.Data.Connection Connection
		{
			// Only a field on a DbTable has a connection. Any other table type, or no table, gives
			// null.
			get { return (_mTable is DbTable) ? (_mTable as DbTable).Connection : null; }
		}
	}

	#endregion

	#region DbTableField

	public class  DbTableField : TableField
	{
		private string _mDbFieldName = "";
		private bool _mDataSourceReadOnly = false;
		private bool _mUpdateIgnore = false;
		private bool _mUpdateLocate = true;
		private FieldUpdateSetModeEnum _mUpdateSet = FieldUpdateSetModeEnum.IfChanged;
		private bool _mUpdateRefresh = true;

		public DbTableField(Table table) : base(table)
		{
		}	

		public DbTableField()
		{
		}

		public override bool Bound 
		{
			get 
			{
				return true;
			}
		}
		
		/// <summary>
		/// Gets or sets the name of the database field this field is based on.
		/// </summary>
		[XmlAttribute]
		[C1Description("DbTableField.DbFieldName", "Gets or sets the name of the database field this field is based on."), C1Category("Data")]
		[Editor(typeof(App.Data.Designer.DBFieldNameEditor), typeof(UITypeEditor))]
		public string DbFieldName
		{
			get {return(_mDbFieldName);}
			set {_mDbFieldName = value; SchemaManager.OnStructureChanged(OwnerSchema);}
		}

		/// <summary>
		/// Gets or sets the value indicating whether the field value in the database can be changed. 
		/// </summary>
		[XmlAttribute]
		[DefaultValue(false)]
		[C1Description("DbTableField.DataSourceReadOnly", "Gets or sets the value indicating whether the field value in the database can be changed."), C1Category("Data")]
		public bool DataSourceReadOnly
		{
			get { return(_mDataSourceReadOnly); }
			set {_mDataSourceReadOnly = value; SchemaManager.OnStructureChanged(OwnerSchema);}
		}
			
		[Browsable(false)]
		public override bool EffectiveReadOnlyUnlessNew
		{
			get 
			{
				// Fields that are read-only in the data source, or filled in by the server, can
				// never be edited, so they are read-only even in new rows.
				if (DataSourceReadOnly || AutoIncrement == AutoIncrementEnum.Server || AutoIncrement == AutoIncrementEnum.ClientAndServer)
					return true;

				return base.EffectiveReadOnlyUnlessNew;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the field value is sent to the database (to the server) for update. 
		/// </summary>
		[XmlAttribute]
		[DefaultValue(false), C1Category("Update")]
		[C1Description("DbTableField.UpdateIgnore", "Gets or sets a value indicating whether the field value is sent to the database (to the server) for update.")]
		public bool UpdateIgnore
		{
			get {return(_mUpdateIgnore);}
			set {_mUpdateIgnore = value; SchemaManager.OnStructureChanged(OwnerSchema);}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the field value is used to locate the database record that is going to be updated. 
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true), C1Category("Update")]
		[C1Description("DbTableField.UpdateLocate", "Gets or sets a value indicating whether the field value is used to locate the database record that is going to be updated.")]
		public bool UpdateLocate
		{
			get {return(_mUpdateLocate);}
			set {_mUpdateLocate = value; SchemaManager.OnStructureChanged(OwnerSchema);}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the field value is set in the database record. 
		/// </summary>
		[XmlAttribute]
		[DefaultValue(FieldUpdateSetModeEnum.IfChanged), C1Category("Update")]
		[C1Description("DbTableField.UpdateSet", "Gets or sets a value indicating whether the field value is set in the database record.")]
		public FieldUpdateSetModeEnum UpdateSet
		{
			get {return(_mUpdateSet);}
			set {_mUpdateSet = value; SchemaManager.OnStructureChanged(OwnerSchema);}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the field value is refreshed, retrieved from the database after updating the database record. 
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true), C1Category("Update")]
		[C1Description("DbTableField.UpdateRefresh", "Gets or sets a value indicating whether the field value is refreshed, retrieved from the database after updating the database record.")]
		public bool UpdateRefresh
		{
			get {return(_mUpdateRefresh);}
			set {_mUpdateRefresh = value; SchemaManager.OnStructureChanged(OwnerSchema);}
		}

	}
	#endregion

}
