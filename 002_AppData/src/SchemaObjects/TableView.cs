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
	/// Defines a table view, which can be used to create a C1DataTable with DataView.GetTable, to create a basic data view and a C1DataTable bound together
	/// with DataView.GetContent, or for ADO.NET data binding with C1DataTable.CreateDataTable. A table view may reflect a database table or a composite table.
	/// </summary>
	public class TableView : BaseTable
	{
		/// <summary>
		/// Field comments follow. The diagram is null when the parameterless constructor is used,
		/// until AfterDeserialize or SetDiagram assigns it.
		/// </summary>
		Diagram diagram;
		/// <summary>
		/// This may be null when only the visual diagram is defined. Every Effective* override
		/// treats null as "no restriction from the table".
		/// </summary>
		Table table;
		bool _fillIgnoreView;
		ViewRelationCollection parentRelations;
		ViewRelationCollection childRelations;
		TableViewFieldCollection fields;
		int testRows;
		/// <summary>
		/// This is the backing field for MemoryResident.
		/// </summary>
		bool cachedTable;
		DesignTimeInfo designerInfo;
		/// <summary>
		/// This holds the table name read from XML. It is used only to resolve the table reference
		/// in AfterDeserialize. The TableName getter reports the live table's name instead.
		/// </summary>
		string _tableName = "";
		string name = "";
		string alias = "";
		string _fillSort = "";
		/// <summary>
		/// These defaults must match the DefaultValue attributes on the matching properties. XML
		/// serialization omits a value that equals its DefaultValue, so a mismatch would change the
		/// value on reload.
		/// </summary>
		bool autoEndAddNew = true;
		DataAccessModeEnum accessMode = DataAccessModeEnum.Static;
		/// <summary>
		/// Virtual paging defaults: 400-row segments, at most 4 cached, with asynchronous and
		/// synchronous fetch zones at 30% and 12% of a segment.
		/// </summary>
		int virtualSegmentSize = 400;
		int virtualSegmentCount = 4;
		int virtualAsyncThreshold = 30;
		int virtualSyncThreshold = 12;
		bool virtualConsolidateRows = true;

		/// <summary>
		/// Initializes a new instance of the <b>TableView</b> class in the given diagram, based on the given table and user object prototype.
		/// </summary>
		public TableView(Diagram diagram, Table table, C1DataRow userObjPrototype) : base(diagram.Schema, userObjPrototype)
		{
			// Assign the diagram and table before commonConstructor. It registers this view with
			// the diagram and builds the relation collections only when the diagram is already
			// set.
			this.diagram = diagram;
			this.table = table;
			commonConstructor();
		}

		/// <summary>
		/// Initializes a new instance of the <b>TableView</b> class in the given diagram, based on the given table.
		/// </summary>
		public TableView(Diagram diagram, Table table) : base(diagram.Schema)
		{
			this.diagram = diagram;
			this.table = table;
			commonConstructor();
		}

		/// <summary>
		/// Initializes a new instance of the <b>TableView</b> class.
		/// </summary>
		public TableView()
		{
			// No diagram is set here, so commonConstructor neither registers the view nor creates
			// Parents and Children. Those stay null until AfterDeserialize or RebuildRelationLists
			// runs.
			commonConstructor();
		}

		/// <summary>
		/// The name of this object used when it is serialized to an XML file.
		/// </summary>
		public override string ToString()
		{
			return name;
		}

		/// <summary>
		/// Called after objects are created by the deserializer on a C1DataSchema,
		/// allowing us to resolve references.
		/// </summary>
		protected internal virtual void AfterDeserialize(Diagram diagram)
		{
			// Rebind after XML load. The diagram must be assigned first, because the relation
			// collections and the table lookup both depend on it.
			this.diagram = diagram;
			// New collections replace any existing ones, so relation lists are empty until
			// RebuildRelationLists runs.
			parentRelations = new ViewRelationCollection(this.diagram);
			childRelations = new ViewRelationCollection(this.diagram);
			// The table is resolved by name. If the name is not found, the table reference keeps
			// its previous value, which is null for a freshly deserialized view.
			if (this.diagram.Schema != null && this.diagram.Schema.Tables.IndexOf(this._tableName) != -1)
			{
				this.table = this.diagram.Schema.Tables[this._tableName];
			}
			// Each field gets its owning view once the view's own references are restored.
			foreach (TableViewField field in fields)
			{
				field.AfterDeserialize(this);
			}
		}

		/// <summary>
		/// This recomputes Parents and Children from the diagram's full relation list. Call it
		/// whenever relations are added, removed or re-pointed.
		/// </summary>
		internal void RebuildRelationLists()
		{
			// Collections can be null for a view built with the parameterless constructor and not
			// yet deserialized.
			if (parentRelations == null)
			{
				parentRelations = new ViewRelationCollection(this.diagram);
			}
			if (childRelations == null)
			{
				childRelations = new ViewRelationCollection(this.diagram);
			}

			this.parentRelations.Clear();
			this.childRelations.Clear();
			foreach (ViewRelation vrel in this.diagram.ViewRelations)
			{
				// The naming is inverted on purpose. Where this view is the parent, the relation
				// leads to children, so it goes into Children. A relation whose parent and child
				// are both this view lands in both lists.
				if (vrel.Parent == this)
				{
					this.childRelations.Add(vrel);
				}
				if (vrel.Child == this)
				{
					this.parentRelations.Add(vrel);
				}
			}
		}

		/// <summary>
		/// Populates the Fields collection of the view, based on the Table or CompositeTable grabbed from the database.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void RetrieveFields()
		{
			// Clearing happens before the null check, so a view without a table ends up with no
			// fields.
			fields.Clear();

			if (table == null)
				return;


			for (int i = 0; i < table.Fields.Count; i++)
			{
				// One view field is built per table field, copying name and data type and keeping
				// a link back to the source field.
				TableField fld = table.Fields[i];

				TableViewField tvFld = new TableViewField(this);
				tvFld.Name = fld.Name;
				tvFld.DataType = fld.DataType;
				tvFld.TableField = fld;
			}

			// Without a diagram there is no schema to consult, so the user-object field step is
			// skipped.
			if (diagram == null)
				return;

			Schema schema = null;
			// A composite table definition takes its schema from its composite table, which may be
			// null. Other diagrams use their own schema.
			if (this.diagram is CompositeTableDef)
			{
				CompositeTable ct = ((CompositeTableDef)this.diagram).CompositeTable;
				if (ct != null)
				{
					schema = ct.Schema;
				}
			}
			else
			{
				schema = diagram.Schema;
			}

			// The extra field is created only when a schema builder is attached.
			if (schema != null && schema.schemaBuilder != null)
			{
				schema.schemaBuilder.CreateUserObjectFieldForTableView(this);
			}
		}

		/// <summary>
		/// This runs from every constructor. It creates the design info and an empty field
		/// collection. It also adds the view to the diagram and creates relation collections, but
		/// only when the diagram is set.
		/// </summary>
		void commonConstructor()
		{
			this.designerInfo = new DesignTimeInfo();
			this.designerInfo.context = this;
			fields = new TableViewFieldCollection(this);

			if (diagram != null)
			{
				diagram.TableViews.Add(this);
				this.parentRelations = new ViewRelationCollection(diagram);
				this.childRelations = new ViewRelationCollection(diagram);
			}
		}

		/// <summary>
		/// This replaces only the diagram reference. It does not register the view with the diagram
		/// or rebuild relations.
		/// </summary>
		internal void SetDiagram(Diagram diagram)
		{
			this.diagram = diagram;
		}

		/// <summary>
		/// This points the view at a new table and re-links each field by database field name. A
		/// field whose name is absent from the new table, or whose source link is missing, gets a
		/// null TableField. Fields of any other kind are left unchanged.
		/// </summary>
		internal void RebindFields(Table table)
		{
			this.table = table;
			for (int i = 0; i < Fields.Count; i++)
			{
				TableViewField tvf = Fields[i];
				TableField fld = tvf.TableField;
				if (fld != null && fld is DbTableField)
				{
					string fldName = ((DbTableField)fld).DbFieldName;
					int index = table.Fields.IndexOf(fldName);
					if (index > -1)
					{
						tvf.TableField = table.Fields[index];
					}
					else
					{
						tvf.TableField = null;
					}
				}
				else if (fld != null && fld is CompositeTableField)
				{
					// A composite field is matched through the database field behind the view
					// field it wraps. The cast requires that inner TableField to be a
					// DbTableField.
					CompositeTableField compFld = (CompositeTableField)fld;
					if (compFld.TableViewField != null && compFld.TableViewField.TableField != null)
					{
						DbTableField dbFld = (DbTableField)compFld.TableViewField.TableField;
						string fldName = dbFld.DbFieldName;
						int index = table.Fields.IndexOf(fldName);
						if (index > -1)
						{
							tvf.TableField = table.Fields[index];
						}
						else
						{
							tvf.TableField = null;
						}
					}
					else
					{
						tvf.TableField = null;
					}
				}
			}
		}

		/// <summary>
		/// This returns null when the view has no diagram. The NotifySchemaChanged calls below all
		/// pass it.
		/// </summary>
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
		/// Gets the Diagram this table view belongs to. Gets null if the table view is not in a Diagram.
		/// </summary>
		[C1Description("TableView.Diagram", "Gets the diagram this table view belongs to."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false), C1Category("Schema")]
		public Diagram Diagram
		{
			get
			{
				return diagram;
			}
		}

		/// <summary>
		/// Gets or sets the database table or composite table this table view is based on. May be null if only the visual diagram has been defined.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), C1Category("Schema"), C1Description("TableView.Table", "Gets the table this table view is based on."), Editor(typeof(EntityEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public Table Table
		{
			get
			{
				return table;
			}
			// Changing the table can make the view's name collide, so uniqueness is re-checked
			// after assignment.
			set
			{
				table = value;
				SchemaManager.EnsureUniqueName(this, null);
			}
		}

		/// <summary>
		/// Gets or sets the name of the table view, which must be unique in the diagram and does not have to match the underlying table name.
		/// </summary>
		[C1Category("Schema"), XmlAttribute(), C1Description("TableView.Name", "Gets or sets the name of the table view.")]
		public override string Name
		{
			get
			{
				return name;
			}
			// The name must stay unique within the diagram. EnsureUniqueNameDiagram runs after the
			// assignment.
			set
			{
				name = value;
				SchemaManager.EnsureUniqueNameDiagram(this);
			}
		}

		/// <summary>
		/// Gets or sets an alias for the table view's underlying table for usage in SQL statements produced for this view.
	    /// Using aliasing it is possible to create Self-joins, in which a single table can be presented in the data view as multiple tables.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false), DefaultValue(""), XmlAttribute()]
		public virtual string Alias
		{
			get
			{
				return alias;
			}
			set
			{
				alias = value;
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}


        /// <summary>
        /// Gets or sets the sort field or fields and the sort order for filling this table view when the DataView
        /// fills data in its underlying data set. Sort order can be "ASC" or "DESC". 
        /// </summary>
		[C1Category("Fill"), C1Description("TableView.FillSort", "Gets or sets the sort field or fields, and sort order for filling the table view with data."), XmlAttribute(), DefaultValue("")]
		public virtual string FillSort
		{
			get
			{
				return _fillSort;
			}
			// Null is stored as an empty string and surrounding spaces are trimmed, so "  Name
			// DESC " becomes "Name DESC". An all-blank value equals the "" default and is not
			// written to XML.
			set
			{
				if (value == null)
					value = "";
				_fillSort = value.Trim();
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this table view is skipped when the data set is filled with data.
		/// </summary>
		[C1Category("Fill"), C1Description("TableView.FillIgnore", "Gets or sets a value indicating whether this table view is skipped when the data set is filled with data."), XmlAttribute(), DefaultValue(false)]
		public virtual bool FillIgnore
		{
			get
			{
				return _fillIgnoreView;
			}
			set
			{
				_fillIgnoreView = value;
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}

		/// <summary>
		/// Specifies whether EndEdit must be called automatically for newly added rows once their primary key is defined.
		/// </summary>
		[C1Category("AddNew"), C1Description("TableView.AutoEndAddNew", "Gets or sets a value indicating whether EndEdit must be called automatically for newly added rows once their primary key is defined."), XmlAttribute(), DefaultValue(true)]
		public virtual bool AutoEndAddNew
		{
			get
			{
				return autoEndAddNew;
			}
			set
			{
				autoEndAddNew = value;
				SchemaManager.NotifySchemaChanged(this.DiagramSchema);
			}
		}

		/// <summary>
		/// Gets the collection of relations in the diagram where this table view is the child table.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ViewRelationCollection Parents
		{
			get
			{
				return parentRelations;
			}
		}

		/// <summary>
		/// Gets the collection of relations in the diagram where this table view is the parent table.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ViewRelationCollection Children
		{
			get
			{
				return childRelations;
			}
		}

		/// <summary>
		/// Gets the collection of fields in this table view. Each will be a column and can be filled with data.
		/// </summary>
		[C1Category("Data"), C1Description("TableView.Fields", "Gets the field collection of the table view."), DescriptionAttribute("TableView fields"), CollectionElementType(typeof(TableViewField)), Browsable(false)]
		public TableViewFieldCollection Fields
		{
			get
			{
				return fields;
			}
		}

		/// <summary>
		/// Gets or sets the design time information, which is stored but not used by implementation, but can be used by designers.
		/// </summary>
		[Browsable(false)]
		public DesignTimeInfo DesignInfo
		{
			get
			{
				return designerInfo;
			}
			set
			{
				// Copy the four coordinates into the existing object rather than replacing it.
				// This keeps its context pointing at this view. A null value throws.
				designerInfo.Left = value.Left;
				designerInfo.Top = value.Top;
				designerInfo.Width = value.Width;
				designerInfo.Height = value.Height;
			}
		}

		/// <summary>
		/// Gets or sets the name of the underlying database table, which allows lookup into the schema when loaded and a table reference may have changed.
		/// This property is intended to be used by the serializer and should not be used directly.
		/// </summary>
		[XmlAttribute, Browsable(false), EditorBrowsable(EditorBrowsableState.Advanced)]
		public string TableName
		{
			// The getter reads the live table so saved XML always reflects the current reference.
			// The setter only stores a name for AfterDeserialize.
			get
			{
				if (table != null)
				{
					return table.Name;
				}
				else
				{
					return "";
				}
			}
			set
			{
				_tableName = value;
			}
		}

		/// <summary>
		/// Gets or sets how data is fetched from the database to the DataView in virtual access mode. Static (default) fetches all data. VirtualUnlimited and
		/// VirtualAutomatic fetch data segment-by-segment. VirtualUnlimited never discards rows. Instead, the cache becomes larger and larger as the view is traversed, 
		/// with performance degrading with larger caches. VirtualAutomatic discards rows to keep only a specified size cache, to manage memory use.
		/// </summary>
		[XmlAttribute(), DefaultValue(DataAccessModeEnum.Static), C1Category("Data"), C1Description("TableView.DataAccessMode", "Gets or sets a value specifying how data is fetched from the database to the table view.")]
		public virtual DataAccessModeEnum DataAccessMode
		{
			get
			{
				return this.accessMode;
			}
			set
			{
				this.accessMode = value;
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}

		/// <summary>
		/// Gets or sets the maximum number of segments that are allowed to be in the cache at any time, in VirtualAutomatic mode.
		/// </summary>
		[XmlAttribute(), DefaultValue(4), C1Category("Data"), C1Description("TableView.VirtualSegmentCount", "Gets or sets the maximum number of segments in the cache in virtual mode.")]
		public virtual int VirtualSegmentCount
		{
			get
			{
				return virtualSegmentCount;
			}
			// Negative counts are stored as 0.
			set
			{
				if (value < 0)
					value = 0;
				virtualSegmentCount = value;
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}
		/// <summary>
		/// This returns 0 in VirtualUnlimited mode. It returns the stored
		/// VirtualSegmentCount in any other mode.
		/// </summary>
		internal int EffectiveSegmentCount
		{
			get
			{
				if (this.accessMode == DataAccessModeEnum.VirtualUnlimited)
					return 0;
				else
					return virtualSegmentCount;
			}
		}

		/// <summary>
		/// Gets or sets the size (number of rows) of a segment of rows fetched from the database in the virtual mode. Note that for large tables,
		/// you need to be careful about how large a segment you use and the number of segments in the cache, because that determines the amount 
		/// of memory you will use overall in your application. For example, seeking to a certain row as a percent value of the full table (relative position)
		/// would require seeking to a potentially large number of rows locally.
		/// </summary>
		[XmlAttribute(), DefaultValue(400), C1Category("Data"), C1Description("TableView.VirtualSegmentSize", "Gets or sets the size (number of rows) of a segment of rows fetched from the database in virtual mode.")]
		public virtual int VirtualSegmentSize
		{
			get
			{
				return virtualSegmentSize;
			}
			// Negative sizes become 0, and odd sizes are rounded up to the next even number. For
			// example, 401 becomes 402 and -5 becomes 0.
			set
			{
				if (value < 0)
					value = 0;
				if (value % 2 != 0)
					value++;
				virtualSegmentSize = value;
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}
		/// <summary>
		/// This is 0 in Static mode. Otherwise it is the larger of the assigned test row count and
		/// the segment size. For example, with a test count of 100 and segment size 400 it gives
		/// 400, and with 1000 it gives 1000.
		/// </summary>
		internal int SegmentRowLimit
		{
			get
			{
				if (this.accessMode == DataAccessModeEnum.Static)
					return 0;
				int testRows = 0;
				if (this.testRows > virtualSegmentSize)
					testRows = this.testRows;
				else
					testRows = virtualSegmentSize;
				return testRows;
			}
			// The setter stores only the test row count. The getter still applies the mode and
			// segment-size rules.
			set
			{
				testRows = value;
			}
		}

		/// <summary>
		/// Gets or sets a percent value from 0 to 100 determining, in virtual mode, the distance to the end of a segment that is considered a
		/// "preemptive fetch zone". A nonzero value below VirtualSyncThreshold also lowers VirtualSyncThreshold to the same value. The default is 30.
		/// </summary>
		[XmlAttribute(), DefaultValue(30), C1Category("Data"), C1Description("TableView.VirtualAsyncThreshold", "Gets or sets a percent value from 0 to 100 determining (in virtual mode) the distance to the end of a segment that is considered a \"preemptive fetch zone\".")]
		public virtual int VirtualAsyncThreshold
		{
			get
			{
				return virtualAsyncThreshold;
			}
			// The value is clamped to the range 0 to 100. A nonzero value below the sync threshold
			// drags the sync threshold down with it. For example, setting 10 while sync is 12
			// leaves both at 10, so the mandatory zone never exceeds the preemptive zone.
			set
			{
				if (value < 0)
					value = 0;
				if (value > 100)
					value = 100;
				virtualAsyncThreshold = value;
				// A value of 0 leaves the sync threshold alone.
				if (value != 0 && value < virtualSyncThreshold)
				{
					virtualSyncThreshold = value;
				}
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}

		/// <summary>
		/// Gets or sets a percent value from 0 to 100 determining, in virtual mode, the distance to the end of a segment that is considered a
		/// "mandatory fetch zone". The default is 12.
		/// </summary>
		[XmlAttribute(), DefaultValue(12), C1Category("Data"), C1Description("TableView.VirtualSyncThreshold", "Gets or sets a percent value from 0 to 100 determining (in virtual mode) the distance to the end of a segment that is considered a \"mandatory fetch zone\".")]
		public virtual int VirtualSyncThreshold
		{
			get
			{
				return virtualSyncThreshold;
			}
			// The value is clamped to the range 0 to 100. Unlike the async setter, this one does
			// not adjust the other threshold, so it can be set above it.
			set
			{
				if (value < 0)
					value = 0;
				if (value > 100)
					value = 100;
				virtualSyncThreshold = value;
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the table view should rebuild its rowset after all rows are
		/// fetched in the VirtualAutomatic mode. Rebuilding reduces memory use greatly.
		/// </summary>
		[XmlAttribute(), DefaultValue(true), C1Category("Data"), C1Description("TableView.VirtualConsolidateRows", "Gets or sets a value indicating (in VirtualAutomatic mode) whether the table view rebuilds its rowset after all rows are fetched.")]
		public virtual bool VirtualConsolidateRows
		{
			get
			{
				return virtualConsolidateRows;
			}
			set
			{
				virtualConsolidateRows = value;
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this table view data must be kept in its entirety in memory at
        /// all times, to optimize performance. This option can only be used in read-only mode.
		/// </summary>
		[XmlAttribute(), DefaultValue(false), C1Category("Data"), C1Description("TableView.MemoryResident", "Gets or sets a value indicating whether this table view data must be kept in its entirety in memory at all times, to optimize performance (can only be used in read-only mode).")]
		public bool MemoryResident
		{
			get
			{
				return this.cachedTable;
			}
			set
			{
				this.cachedTable = value;
				SchemaManager.NotifySchemaChanged(DiagramSchema);
			}
		}

		/// <summary>
		/// Returns the effective value of the ReadOnly property. If true, no editing will be allowed while displaying this
		/// table view's contents. This property takes into account the value of the table associated with this view, meaning
		/// that if the underlying table has its ReadOnly property set to true, no editing will be allowed in the table view
		/// even if the ReadOnly property of the view is set to false.
		/// </summary>
		public override bool EffectiveReadOnly
		{
			get
			{
				// The table's restriction wins. A read-only table makes the view read-only
				// whatever the view's own setting is.
				if (this.table != null && this.table.EffectiveReadOnly)
					return true;
				else
					return base.EffectiveReadOnly;
			}
		}

		/// <summary>
		/// Returns the effective value of the AllowAddNew property. If true, new records can be added via the table view.
		/// This property takes into account the value of the table associated with this view, meaning
		/// that if the underlying table has its AllowAddNew property set to false, but the view has its AllowAddNew property set
		/// to true, no rows can be added via the view because no rows can be added via the table.
		/// </summary>
		public override bool EffectiveAllowAddNew
		{
			get
			{
				// The view can add rows only if its table also allows it. With no table, the base
				// setting decides.
				if (this.table != null && !this.table.EffectiveAllowAddNew)
					return false;
				else
					return base.EffectiveAllowAddNew;
			}
		}

		/// <summary>
		/// Returns the effective value of the AllowDelete property. If true, records can be deleted via the table view.
		/// This property takes into account the value of the table associated with this view, meaning
		/// that if the underlying table has its AllowDelete property set to false, but the view has its AllowDelete property set
		/// to true, no rows can be deleted via the view because no rows can be deleted via the table.
		/// </summary>
		public override bool EffectiveAllowDelete
		{
			get
			{
				// The view can delete rows only if its table also allows it. With no table, the
				// base setting decides.
				if (this.table != null && !this.table.EffectiveAllowDelete)
					return false;
				else
					return base.EffectiveAllowDelete;
			}
		}

		/// <summary>
		/// Gets the primary key of this view as a comma-separated list of the names of the fields in the view's Fields
		/// collection that have their PrimaryKey property set.
		/// </summary>
		public override string PrimaryKey
		{
			get
			{
				// Names are joined in field order with ", ". For example, key fields Id and Code
				// give "Id, Code". No key fields give "".
				string keyFields = "";
				foreach (TableViewField fld in this.fields)
				{
					if (fld.PrimaryKey)
					{
						if (keyFields.Length != 0)
							keyFields += ", ";
						keyFields += fld.Name;
					}
				}
				return keyFields;
			}
		}

		/// <summary>
		/// Returns the effective value of the AutoEndAddNew property. If true, EndEdit is called automatically for newly added rows once their primary key is defined.
		/// </summary>
		protected internal override bool EffectiveAutoEndAddNew
		{
			// The view's own setting is returned directly, without consulting the table.
			get
			{
				return this.AutoEndAddNew;
			}
		}
	}

	/// <summary>
	/// This class has the same members as TableView but with browsable attributes set for code generation.
	/// </summary>
	public class CompositeDefView : TableView
	{
		/// <summary>
		/// Initializes a new instance of the <b>CompositeDefView</b> class in the given diagram, based on the given table and user object prototype.
		/// </summary>
		public CompositeDefView(Diagram diagram, Table table, C1DataRow userObjPrototype) : base(diagram, table, userObjPrototype)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <b>CompositeDefView</b> class in the given diagram, based on the given table.
		/// </summary>
		public CompositeDefView(Diagram diagram, Table table) : base(diagram, table)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <b>CompositeDefView</b> class.
		/// </summary>
		public CompositeDefView()
		{
		}

		/// <summary>
		/// Gets or sets an alias for the table view's underlying table for usage in SQL statements produced for this view.
	    /// Using aliasing it is possible to create Self-joins, in which a single table can be presented in the data view as multiple tables.
		/// </summary>
		[C1Category("Misc"), EditorBrowsable(EditorBrowsableState.Always), C1Description("CompositeDefView.Alias", "Gets or sets the alias used for this table view in the SQL statement generated for fetching rows into the composite table."), Browsable(true), DefaultValue(""), XmlAttribute()]
		public override string Alias
		{
			get
			{
				return base.Alias;
			}
			set
			{
				base.Alias = value;
			}
		}

		
		/// <summary>
		/// Specifies whether records can be deleted via the table view. If the underlying table defines an AllowDelete=false, no rows can be deleted via the view,
		/// regardless of the table view's AllowDelete property setting.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false), DefaultValue(true), XmlAttribute()]
		public override bool AllowDelete
		{
			get { return base.AllowDelete; }
			set { base.AllowDelete = value; }
		}

		/// <summary>
		/// Gets the collection of constraints at the record level in this table view.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Advanced)]
		public override ConstraintCollection ConstraintsRecordLevel
		{
			get { return base.ConstraintsRecordLevel; }
		}

		/// <summary>
		/// Gets the collection of constraints at the field ("column") level in this table view.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Advanced)]
		public override ConstraintCollection ConstraintsFieldLevel
		{
			get { return base.ConstraintsFieldLevel; }
		}

		/// <summary>
		/// Gets or sets the sort field or fields and the sort order for filling this table view when the DataView
        /// fills data in its underlying data set. Sort order can be "ASC" or "DESC". 
        /// </summary>
		[XmlAttribute(), EditorBrowsable(EditorBrowsableState.Advanced), DefaultValue(""), Browsable(false)]
		public override string FillSort
		{
			get { return base.FillSort; }
			set { base.FillSort = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether this table view is skipped when the data set is filled with data.
		/// This is used to improve performance or avoid server or connection errors when the underlying table cannot
		/// be filled correctly without specific filter and order by clauses.
		/// </summary>
		[XmlAttribute(), DefaultValue(false), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override bool FillIgnore
		{
			get { return base.FillIgnore; }
			set { base.FillIgnore = value; }
		}

		/// <summary>
		/// Specifies whether EndEdit must be called automatically for newly added rows once their primary key is defined.
		/// This property defaults to "true", but can be set to "false" to allow customization of row keys in the presence of unique key contraints.
		/// </summary>
		[XmlAttribute(), DefaultValue(true), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override bool AutoEndAddNew
		{
			get { return base.AutoEndAddNew; }
			set { base.AutoEndAddNew = value; }
		}

		/// <summary>
		/// Gets or sets how data is fetched from the database to the DataView in virtual access mode. Static (default) fetches all data. VirtualUnlimited and
		/// VirtualAutomatic fetch data segment-by-segment. VirtualUnlimited never discards rows. Instead, the data view rowset becomes larger and larger as 
		/// the view is traversed, with performance degrading with larger caches. VirtualAutomatic discards rows to keep only a specified size cache, 
		/// to manage memory use.
		/// </summary>
		[XmlAttribute(), DefaultValue(DataAccessModeEnum.Static), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override DataAccessModeEnum DataAccessMode
		{
			get { return base.DataAccessMode; }
			set { base.DataAccessMode = value; }
		}

		/// <summary>
		/// Gets or sets the maximum number of segments that are allowed to be in the cache at any time, in VirtualAutomatic mode.
		/// </summary>
		[XmlAttribute(), DefaultValue(4), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override int VirtualSegmentCount
		{
			get { return base.VirtualSegmentCount; }
			set { base.VirtualSegmentCount = value; }
		}
		/// <summary>
		/// Gets or sets the size (number of rows) of a segment of rows fetched from the database in turn, if the DataView's AccessMode property
		/// is set to one of the virtual access modes. Note that for large tables,
		/// you need to be careful about how large a segment you use and the number of segments in the cache, because that determines the amount 
		/// of memory you will use overall in your application. For example, seeking to a certain row as a percent value of the full table (relative position)
		/// would require seeking to a potentially large number of rows locally.
		/// </summary>
		[XmlAttribute(), DefaultValue(400), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override int VirtualSegmentSize
		{
			get { return base.VirtualSegmentSize; }
			set { base.VirtualSegmentSize = value; }
		}

		/// <summary>
		/// Gets or sets the percent value defining the zone at the end of a segment where rows are preemptively fetched while scrolling,
		/// if the DataView's DataAccessMode property is set to one of the virtual access modes.
		/// </summary>
		[XmlAttribute(), DefaultValue(30), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override int VirtualAsyncThreshold
		{
			get { return base.VirtualAsyncThreshold; }
			set { base.VirtualAsyncThreshold = value; }
		}

		/// <summary>
		/// Gets or sets the percent value defining the zone at the end of a segment where a database fetch is done immediately.
		/// </summary>
		[XmlAttribute(), DefaultValue(12), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override int VirtualSyncThreshold
		{
			get { return base.VirtualSyncThreshold; }
			set { base.VirtualSyncThreshold = value; }
		}

		/// <summary>
		/// Gets or sets the value specifying whether the client should rebuild its rowset after all rows are read, if the DataView's DataAccessMode property
		/// is set to one of the virtual access modes. Rebuilding reduces memory use greatly.
		/// </summary>
		[XmlAttribute(), DefaultValue(true), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(false)]
		public override bool VirtualConsolidateRows
		{
			get { return base.VirtualConsolidateRows; }
			set { base.VirtualConsolidateRows = value; }
		}
	}
}
