using System;
using System.Xml;
using System.Xml.Serialization;
using C1.Util.Xml.Serialization;
using System.ComponentModel;
using C1.Util.Localization;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// Represents the description of composite tables. Composite tables contain selections from other tables.
	/// </summary>
	[Serializable]
	public class CompositeTable : Table, IMemberTypeEncoder
	{
		private CompositeTableDef _compTableDef;

		/// <summary>
		/// Both the short and the qualified names decode to the same type, so saved schemas using
		/// either form still load.
		/// </summary>
		private static MemberTypeEncoderHelper  _teh = new MemberTypeEncoderHelper(
			new object[,]{
							 { typeof(DataSetDef), "DataSetDef" }, 
							 { typeof(DataSetDef), "C1.Data.DataSetDef" },
							 { typeof(CompositeTableDef), "CompositeTableDef" }, 
							 { typeof(CompositeTableDef), "C1.Data.CompositeTableDef" }
						 });

		/// <summary>
		/// Provides an internal support for serialization and not the user thread.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string TypeToString(object o)
		{
			return _teh.TypeToString(o);
		}

		/// <summary>
		/// Provides an internal support for serialization and not the user thread.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public Type StringToType(string str)
		{
			return _teh.StringToType(str);
		}

		private bool _allowMultiConns = false;

		/// <summary>
		/// Creates a CompositeTable object.
		/// </summary>
		/// <param name="schema">The Schema object to which the table is added.</param>
		/// <param name="userObjPrototype">The prototype of user objects.</param>
		public CompositeTable(Schema schema, C1DataRow userObjPrototype)
			: base(schema, userObjPrototype)
		{
			// Only the constructors that take a schema create a definition. A table built without
			// parameters keeps a null definition until deserialization assigns one, and until then
			// AfterDeserialize and EffectiveReadOnly would dereference null.
			_compTableDef = new CompositeTableDef(this);
		}

		/// <summary>
		/// Creates a CompositeTable object.
		/// </summary>
		/// <param name="schema">The Schema object to which the table is added.</param>
		public CompositeTable(Schema schema) : base(schema)
		{
			_compTableDef = new CompositeTableDef(this);
		}

		/// <summary>
		/// Creates a CompositeTable object.
		/// </summary>
		public CompositeTable() : base()
		{}

		// implements xml ISerializable
		internal protected override void AfterDeserialize(Schema schema)
		{
			// The definition is restored first, while this table's own fields are restored last.
			_compTableDef.AfterDeserialize(schema);
			// keep this here - it is called the last 
			// because we cannot initialize some critical data 
			// (e.g. fields in DbReaderX instances) 
			// unless all components are in place 
			base.AfterDeserialize(schema);
		}

		/// <summary>
		/// Gets the composite table definition diagram.
		/// </summary>
		[Browsable(false), TypeSerialization(TypeSerialization.Custom), R("CompositeTable.CompositeTableDef", "Gets the composite table definition diagram."), S("Schema")]
		public CompositeTableDef CompositeTableDef
		{
			get
			{
				return _compTableDef;
			}
			set
			{
				// Replaced without notifying the schema manager.
				_compTableDef = value;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the table and all constituent tables are read only.
		/// </summary>
		[Browsable(false)]
		public override bool EffectiveReadOnly
		{
			get
			{
				// Reading walks the constituent views: the table is read only when it is itself
				// read only, or when every view is. With no views it counts as read only.
				if (ReadOnly) return true;
				// we have to go through all the TableView-s 
				// to establish the full read-only state
				foreach (TableView tv in _compTableDef.TableViews)
					if (!tv.EffectiveReadOnly) return false;
				
				return true;
			}
		}
	
		/// <summary>
		/// Gets or sets a value indicating whether constituent tables are allowed to use different connections.
		/// </summary>
		[XmlAttribute, DefaultValue(false), R("CompositeTable.AllowMultipleConnections", "Gets or sets a value indicating whether constituent tables are allowed to use different connections."), S("Data")]
		public bool AllowMultipleConnections
		{
			get
			{
				return _allowMultiConns;
			}
			set
			{
				// Unlike the other settings, this one raises no schema change when it is set.
				_allowMultiConns = value;
			}
		}

		// hide in designer
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false), XmlAttribute, DefaultValue(TableUpdateLocateModeEnum.PrimaryKeyAndChangedFields)]
		public override TableUpdateLocateModeEnum UpdateLocateMode
		{
			get
			{
				return base.UpdateLocateMode;
			}
			set
			{
				// These overrides only hide the settings in the designer; the base setter still
				// stores the value and notifies.
				base.UpdateLocateMode = value;
			}
		}

		// hide in designer
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false), XmlAttribute, DefaultValue(TableUpdateRefreshModeEnum.IfPossible)]
		public override TableUpdateRefreshModeEnum UpdateRefreshMode
		{
			get
			{
				return base.UpdateRefreshMode;
			}
			set
			{
				base.UpdateRefreshMode = value;
			}
		}

		// hide in designer
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false), XmlAttribute, DefaultValue(true)]
		public override bool IgnoreDeleteError
		{
			get
			{
				return base.IgnoreDeleteError;
			}
			set
			{
				base.IgnoreDeleteError = value;
			}
		}
	}
}
