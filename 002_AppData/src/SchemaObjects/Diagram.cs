using System;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Xml;
using System.Xml.Serialization;
using System.Data;

using C1.Util.Localization;
using C1.Util.Xml.Serialization;

namespace App.Data.SchemaObjects
{
	//--------------------------------------------------------------------
	public abstract class Diagram
	{
		/// <summary>
		/// Null when built through the parameterless constructor until AfterDeserialize assigns it.
		/// </summary>
		private Schema _schema;
		private TableViewCollection _tableViews;
		private ViewRelationCollection _viewRelations;
		private string _name = "";
		//--------------------------------------------------------------------
		/// <summary>
		/// Creates an instance of Diagram class belonging to the specified schema.
		/// </summary>
		protected Diagram(Schema schema)
		{
			_schema = schema;
			// Both collections hold this diagram so items added through them are bound to it.
			_tableViews = new TableViewCollection(this);
			_viewRelations = new ViewRelationCollection(this);
		}
		/// <summary>
		/// Parameterless ctor. Default ctor sets the Schema to null.
		/// </summary>
		protected Diagram()
		{
			// Used by XML deserialization; Schema stays null until AfterDeserialize is called.
			_tableViews = new TableViewCollection(this);
			_viewRelations = new ViewRelationCollection(this);
		}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
		public override string ToString() {return _name;}
		//--------------------------------------------------------------------
		public override int GetHashCode() {return _name.GetHashCode();}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
		/// <summary>
		/// Performs actions that should be taken on deserialization.
		/// </summary>
		protected internal virtual void AfterDeserialize(Schema schema)
		{
			// Must run before the child loops, since children may reach the schema through this
			// diagram.
			_schema = schema;

			// Views are bound before relations; relations may look up their end views.
			foreach (TableView tv in _tableViews) tv.AfterDeserialize(this);
			foreach (ViewRelation vr in _viewRelations) vr.AfterDeserialize(this);

			// Runs last so the relation lists are rebuilt only after every view and relation has
			// its diagram.
			InitializeTableViews();
		}
		//--------------------------------------------------------------------
		internal void InitializeTableViews()
		{
			// Needs every ViewRelation already in the collection; call again after relations are
			// added or removed.
			foreach (TableView tv in _tableViews) tv.RebuildRelationLists();
		}
		//--------------------------------------------------------------------
		internal void CollectTables(ArrayList tables, ArrayList rels)
		{
			// Tables already in the list are skipped, so the same table is added once even when
			// several views show it.
			foreach (TableView tv in _tableViews)
			{
				Table t = tv.Table;
				if (!tables.Contains(t)) tables.Add(t);
				CompositeTable ct = t as CompositeTable;
				// Nested composite tables pull in their own member tables; null is passed so their
				// relations are not collected twice.
				if (ct != null)
					ct.CompositeTableDef.CollectTables(tables, null);
			}

			// Keeps only relations with both ends present in the collected set, e.g. tables {A,B}
			// and relations A-B, A-C give only A-B.
			if (rels != null)
				foreach (Relation r in _schema.Relations)
					if (r.Parent != null && r.Child != null && tables.Contains(r.Parent) && tables.Contains(r.Child))
						rels.Add(r);
		}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the schema this diagram belongs to.
		/// </summary>
		[C1Description("Diagram.Schema", "Gets the schema the diagram belongs to.")]
		[C1Category("Schema")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Schema Schema
		{
			get {return _schema;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets or sets the name of the diagram object.
		/// </summary>
		[C1Category("Schema")]
		[C1Description("Diagram.Name", "Gets or sets the name of the diagram object.")]
		[XmlAttribute]
		public virtual string Name
		{
			get{return _name;}
			set
			{
				// Null is stored as given, which would make ToString return null and GetHashCode
				// throw.
				_name = value;
				// Passes the diagram itself, unlike most setters here which pass the schema.
				SchemaManager.Modify(this);
			}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the collection of table views.
		/// </summary>
		[C1Description("Diagram.TableViews", "Gets the collection of table views.")]
		[C1Category("Schema")]
		[Browsable(false)]
		[CollectionElementType(typeof(TableView))]
		public virtual TableViewCollection TableViews
		{
			get{return _tableViews;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the collection of view relations.
		/// </summary>
		[C1Description("Diagram.ViewRelations", "Gets the collection of view relations.")]
		[C1Category("Schema")]
		[Browsable(false)]
		[CollectionElementType(typeof(ViewRelation))]
		public virtual ViewRelationCollection ViewRelations
		{
			get{return _viewRelations;}
		}
		//--------------------------------------------------------------------
	}
	//--------------------------------------------------------------------
	//--------------------------------------------------------------------

	//--------------------------------------------------------------------
	public class DataSetDef : Diagram
	{
		/// <summary>
		/// Both settings objects exist by default, so a DataSetDef always has cache and field
		/// defaults unless a setter replaces them with null.
		/// </summary>
		private CacheProperties _cacheProperties = new CacheProperties();
		private FieldDefaults _fieldDefaults = new FieldDefaults();

		/// <summary>
		/// Creates an instance of DataSetDef object belonging to the schema.
		/// </summary>
		/// <param name="schema"></param>
		public DataSetDef(Schema schema) : base(schema)
		{
			// Adds itself to the schema's DataSetDefs at construction; the parameterless path
			// skips this and leaves the caller to register it.
			if (Schema != null) Schema.DataSetDefs.Add(this);
		}

		/// <summary>
		/// Parameterless constructor, used in XML deserialization.
		/// </summary>
		public DataSetDef() {}

		/// <summary>
		/// Gets the CacheProperties object containing cache settings.
		/// </summary>
		[C1Description("DataSetDef.CacheProperties", "Gets the CacheProperties object containing cache settings.")]
		public CacheProperties CacheProperties
		{
			get {return _cacheProperties;}
			// Unlike the other setters, these do not call SchemaManager.Modify.
			set {_cacheProperties = value;}
		}

		/// <summary>
		/// Gets the FieldDefaults object containing default settings
		/// used for fields accessed through this data set.
		/// </summary>
		[C1Description("DataSetDef.FieldDefaults", "Gets the FieldDefaults object containing default settings used for fields accessed through this data set.")]
		public FieldDefaults FieldDefaults
		{
			get {return _fieldDefaults;}
			set {_fieldDefaults = value;}
		}
	}
	//--------------------------------------------------------------------
	/// <summary>
	/// Encapsulates settings used to perform caching.
	/// </summary>
	[TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public class CacheProperties
	{
		/// <summary>
		/// Each default is a constant so the same value serves both the field initializer and the
		/// DefaultValue attribute, which controls whether XML writes it.
		/// </summary>
		private const int _defaultPoolSize = 10;
		/// <summary>
		/// 0 means wait without limit; any positive value is a number of seconds.
		/// </summary>
		private const int _defaultPoolTimeout = 0;//indefinitely
		private const CacheModeEnum _defaultCacheMode = CacheModeEnum.InWebForms;
		private const CacheStorageEnum _defaultCacheStorage = CacheStorageEnum.File;
		private const bool _defaultCacheCompressed = false;
		private const string _defaultCacheStoragePath = "";

		/// <summary>
		/// Limits how many data sets this DataSetDef may keep in the cache at once.
		/// </summary>
		private const int _defaultMaxCount = 50;
		private const CacheStorageEnum _defaultChangesCacheStorage = CacheStorageEnum.File;
		private const bool _defaultChangesCacheCompressed = false;
		private const string _defaultChangesCacheStoragePath = "";

		private int _poolSize = _defaultPoolSize;
		private int _poolTimeout = _defaultPoolTimeout;
		private CacheModeEnum _cacheMode = _defaultCacheMode;
		private CacheStorageEnum _cacheStorage = _defaultCacheStorage;
		private bool _cacheCompressed = _defaultCacheCompressed;
		private string _cacheStoragePath = _defaultCacheStoragePath;

		private int _maxCount = _defaultMaxCount;
		private CacheStorageEnum _changesCacheStorage = _defaultChangesCacheStorage;
		private bool _changesCacheCompressed = _defaultChangesCacheCompressed;
		private string _changesCacheStoragePath = _defaultChangesCacheStoragePath;

		/// <summary>
		/// Creates an instance of the CacheProperties object.
		/// </summary>
		public CacheProperties() {}

		/// <summary>
		/// Gets or sets the maximum number of data set objects that can
		/// be used simultaneously for fetching data by different threads
		/// on a server.
		/// </summary>
		[C1Description("CacheProperties.PoolSize", "Gets or sets the maximum number of data set objects that can be used simultaneously for fetching data by different threads on a server.")]
		[XmlAttribute]
		[DefaultValue(_defaultPoolSize)]
		public int PoolSize
		{
			get {return _poolSize;}
			set {_poolSize = value;}
		}

		/// <summary>
		/// Gets or sets the number of seconds to wait while all existing data set
		/// objects are busy serving other threads on the server and a new object cannot
		/// be created because there the PoolSize limit is already reached.
		/// PoolTimeout = 0 means wait indefinitely.
		/// </summary>
		[C1Description("CacheProperties.PoolTimeout", "Gets or sets the number of seconds to wait while all existing data set objects are busy serving other threads on the server and a new object cannot be created because there the PoolSize limit is already reached. PoolTimeout = 0 means wait indefinitely.")]
		[XmlAttribute]
		[DefaultValue(_defaultPoolTimeout)]
		public int PoolTimeout
		{
			get {return _poolTimeout;}
			set {_poolTimeout = value;}
		}

		/// <summary>
		/// Gets or sets a value indicating under what conditions caching is enabled.
		/// </summary>
		[C1Description("CacheProperties.CacheMode", "Gets or sets a value indicating under what conditions caching is enabled.")]
		[XmlAttribute]
		[DefaultValue(_defaultCacheMode)]
		public CacheModeEnum CacheMode
		{
			get {return _cacheMode;}
			set {_cacheMode = value;}
		}

		/// <summary>
		/// Gets or sets the storage medium used to cache data.
		/// </summary>
		[C1Description("CacheProperties.CacheStorage", "Gets or sets the storage medium used to cache data.")]
		[XmlAttribute]
		[DefaultValue(_defaultCacheStorage)]
		public CacheStorageEnum CacheStorage
		{
			get {return _cacheStorage;}
			set {_cacheStorage = value;}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the data in cache should be compressed.
		/// </summary>
		[C1Description("SessionCacheProperties.CacheCompressed", "Gets or sets a value indicating whether the data in cache should be compressed.")]
		[XmlAttribute]
		[DefaultValue(_defaultCacheCompressed)]
		public bool CacheCompressed
		{
			get {return _cacheCompressed;}
			set {_cacheCompressed = value;}
		}

		/// <summary>
		/// Gets or sets the path for storing cache data files, if CacheStorage = File.
		/// </summary>
		[C1Description("CacheProperties.CacheStoragePath", "Gets or sets the path for storing cache data files, if CacheStorage = File.")]
		[XmlAttribute]
		[DefaultValue(_defaultCacheStoragePath)]
		public string CacheStoragePath
		{
			get {return _cacheStoragePath;}
			set {_cacheStoragePath = value;}
		}

		/// <summary>
		/// Gets or sets the maximum number of data sets that can be
		/// stored in the cache for this DataSetDef.
		/// </summary>
		[C1Description("CacheProperties.MaxCount", "Gets or sets the maximum number of data sets that can be stored in the cache for this DataSetDef.")]
		[XmlAttribute]
		[DefaultValue(_defaultMaxCount)]
		public int MaxCount
		{
			get {return _maxCount;}
			set {_maxCount = value;}
		}

		/// <summary>
		/// Gets or sets the storage medium used to cache changes made by the user.
		/// </summary>
		[C1Description("CacheProperties.ChangesCacheStorage", "Gets or sets the storage medium used to cache changes made by the user.")]
		[XmlAttribute]
		[DefaultValue(_defaultChangesCacheStorage)]
		public CacheStorageEnum ChangesCacheStorage
		{
			get {return _changesCacheStorage;}
			set {_changesCacheStorage = value;}
		}

		/// <summary>
		/// Gets or sets a value indicationg whether the cached changes should be compressed.
		/// </summary>
		[C1Description("SessionCacheProperties.ChangesCacheCompressed", "Gets or sets a value indicationg whether the cached changes should be compressed.")]
		[XmlAttribute]
		[DefaultValue(_defaultChangesCacheCompressed)]
		public bool ChangesCacheCompressed
		{
			get {return _changesCacheCompressed;}
			set {_changesCacheCompressed = value;}
		}

		/// <summary>
		/// Gets or sets the path for storing cached changes, if ChangesCacheMode = File.
		/// </summary>
		[C1Description("CacheProperties.ChangesCacheStoragePath", "Gets or sets the path for storing cached changes, if ChangesCacheMode = File.")]
		[XmlAttribute]
		[DefaultValue(_defaultChangesCacheStoragePath)]
		public string ChangesCacheStoragePath
		{
			get {return _changesCacheStoragePath;}
			set {_changesCacheStoragePath = value;}
		}
	}

	//--------------------------------------------------------------------

	/// <summary>
	/// Encapsulates default settings used for data fields.
	/// </summary>
	[TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public class FieldDefaults
	{
		/// <summary>
		/// Both flags default to false, so string fields keep nulls and empty strings as stored
		/// unless enabled.
		/// </summary>
		private bool _convertNullToEmpty;
		private bool _convertEmptyToNull;

		/// <summary>
		/// Creates an instance of the FieldDefaults object.
		/// </summary>
		public FieldDefaults() {}

		/// <summary>
		/// Gets or sets a value indicating whether DbNull values of string fields
		/// are returned as empty strings.
		/// </summary>
		[C1Description("FieldDefaults.ConvertNullToEmpty", "Gets or sets a value indicating whether DbNull values of string fields are returned as empty strings.")]
		[XmlAttribute]
		[DefaultValue(false)]
		public bool ConvertNullToEmpty
		{
			get {return _convertNullToEmpty;}
			set {_convertNullToEmpty = value;}
		}

		/// <summary>
		/// Gets or sets a value indicating whether empty strings are stored as DbNull
		/// values for string fields.
		/// </summary>
		[C1Description("FieldDefaults.ConvertEmptyToNull", "Gets or sets a value indicating whether empty strings are stored as DbNull values for string fields.")]
		[XmlAttribute]
		[DefaultValue(false)]
		public bool ConvertEmptyToNull
		{
			get {return _convertEmptyToNull;}
			set {_convertEmptyToNull = value;}
		}
	}

	//--------------------------------------------------------------------

	/// <summary>
	/// Represents a composite table definition.
	/// </summary>
	public class CompositeTableDef : Diagram
	{
		/// <summary>
		/// Null after XML deserialization until AfterDeserialize finds a composite table under the
		/// saved name.
		/// </summary>
		private CompositeTable _compositeTable;
		/// <summary>
		/// Holds only the name read from XML; it is used once, in AfterDeserialize, and never read
		/// back by the getter.
		/// </summary>
		private string _compositeTableName = "";
		/// <summary>
		/// Creates an instance of CompositeTableDef class belonging to the schema
		/// </summary>
		/// <param name="compositeTable"></param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public CompositeTableDef(CompositeTable compositeTable) : base(compositeTable.Schema)
		{
			// base(compositeTable.Schema) dereferences the argument, so passing null throws before
			// this line.
			_compositeTable = compositeTable;
		}
		/// <summary>
		/// Parameterless ctor. Default constructor sets the Schema to null.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public CompositeTableDef() {}

		//--------------------------------------------------------------------
		/// <summary>
		/// Performs actions that should be taken on deserialization.
		/// </summary>
		protected internal override void AfterDeserialize(Schema schema)
		{
			// Runs first so Schema is set before it is used for the lookup below.
			base.AfterDeserialize(schema);
			// The name lookup is case-insensitive; a missing name leaves the reference null, as
			// does a table that is not a CompositeTable.
			if (Schema != null && Schema.Tables.IndexOf(_compositeTableName) != -1)
				_compositeTable = Schema.Tables[_compositeTableName] as CompositeTable;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the composite table this diagram belongs to.
		/// </summary>
		[C1Description("CompositeTableDef.CompositeTable", "Gets the composite table the diagram belongs to.")]
		[C1Category("Schema")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public CompositeTable CompositeTable
		{
			get {return _compositeTable;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the composite table name.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		[XmlAttribute]
		public string CompositeTableName
		{
			// The getter reports the live table's name, not the stored field, so a renamed table
			// is saved under its new name.
			get {return _compositeTable == null ? "" : _compositeTable.Name;}
			set {_compositeTableName = value;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the collection of composite table views.
		/// </summary>
		[CollectionElementType(typeof(CompositeDefView))]
		public override TableViewCollection TableViews
		{
			// Overridden only to change the CollectionElementType attribute; storage is the base
			// collection.
			get{return base.TableViews;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the collection of composite table view relations.
		/// </summary>
		[CollectionElementType(typeof(CompositeDefRelation))]
		public override ViewRelationCollection ViewRelations
		{
			get{return base.ViewRelations;}
		}
		//--------------------------------------------------------------------
	}
	//--------------------------------------------------------------------
	//--------------------------------------------------------------------

	/// <summary>
	/// Represents the collection of the TableView objects of a diagram.
	/// </summary>
	public class TableViewCollection : CollectionBase
	{
		private Diagram _schemaDiagram;
 
		//--------------------------------------------------------------------
		internal TableViewCollection(Diagram diagram)
		{
			_schemaDiagram = diagram;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// IList indexer - accesses the collection by index.
		/// </summary>
		public TableView this[int index] {get {return (TableView)List[index];}}
		//--------------------------------------------------------------------
		/// <summary>
		/// Determines the index of the object based on its Name property.
		/// </summary>
		/// <param name="name">The object name.</param>
		/// <returns>The index of the object.</returns>
		public int IndexOf(string name)
		{
			for (int i = 0; i < Count; i++)
			{
				// Case-insensitive and culture-invariant, so "Orders" and "ORDERS" match; with
				// duplicates the first match wins.
				if (string.Compare(this[i].Name, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
					return i;
			}
			return -1;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Determines the index of the specified object.
		/// </summary>
		/// <param name="tableView">The object to retrieve index of.</param>
		/// <returns>The index of the object.</returns>
		public int IndexOf(TableView tableView)
		{
			for (int i = 0; i < Count; i++)
			{
				if (this[i] == tableView) return i;
			}
			return -1;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the TableView object by its Name property.
		/// </summary>
		/// <param name="name">The Name property value to search for.</param>
		/// <returns>The corresponding TableView object, or null if no object with this name
		/// could be found in the collection.</returns>
		public TableView this[string name]
		{
			get
			{
				int i = IndexOf(name);
				return i == -1 ? null : this[i];
			}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// The only correct way of adding objects to the collection.
		/// </summary>
		/// <param name="obj">The object to be added to the collection.</param>
		public void Add(TableView obj)
		{
			// Binds the view to this collection's diagram before it is listed; Insert does not do
			// this.
			obj.SetDiagram(_schemaDiagram);
			List.Add(obj);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Inserts an object into the collection at specified position. For internal use only.
		/// </summary>
		/// <param name="index">Position to insert the object at.</param>
		/// <param name="obj">The object to insert.</param>
		public void Insert(int index, TableView obj)
		{
			// Does not set the diagram; the caller must call SetDiagram, unlike Add.
			List.Insert(index, obj);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Reemoves an object from the collection. For internal use only.
		/// </summary>
		/// <param name="obj">The object to remove.</param>
		public void Remove(TableView obj)
		{
			List.Remove(obj);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Copies the elements of the collection to an array.
		/// </summary>
		/// <param name="array">The one-dimentional array that is the destination of the elements.</param>
		/// <param name="index">The zero-based index in the array at which copying begins.</param>
		public void CopyTo(TableView[] array, int index)
		{
			List.CopyTo(array, index);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Determines whether the collection contains an object with the specified name.
		/// </summary>
		/// <param name="name">The name to check for.</param>
		/// <returns>true if the object is present in the collection, otherwise false.</returns>
		public bool Contains(string name)
		{
			return IndexOf(name) >= 0;
		}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
		/// <summary>
		/// Performs actions that should be taken in the client application after the object has
		/// been inserted successfully into the IList.
		/// </summary>
		/// <param name="index">The zero-based index at which value was inserted into the collection.</param>
		/// <param name="value">The TableView object that was just inserted into the collection.</param>
		/// <remarks>This method encapsulates actions that should be taken after the object has been inserted
		/// successfully into the collecion. Updating of the schema storage is a primary example.
		/// The object passed in should not be considered usable in this method, as
		/// it might have been referenced by more than one collection. Thus triggering
		/// actions based on inspected property values of the object is not supported either.</remarks>
		protected override void OnInsertComplete(int index, object value)
		{
			TableView tv = (TableView)value;
			// Runs for Add and Insert alike, because CollectionBase raises it on every insertion.
			SchemaManager.OnAdd(tv);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Performs actions that should be taken in the client application after the object has been
		/// removed successfully from the IList.
		/// </summary>
		/// <param name="index">The zero-based index at which value was removed from the collection.</param>
		/// <param name="value">The TableView object that was just removed from the collection.</param>
		/// <remarks>This method encapsulates actions that should be taken after the object has been
		/// removed successfully from the collecion. Updating of the schema storage is a primary example.
		/// The object passed in should not be considered usable in this method, as
		/// it might have been referenced by more than one collection. Thus triggering
		/// actions based on inspected property values of the object is not supported either.</remarks>
		protected override void OnRemoveComplete(int index, object value)
		{
			TableView tv = (TableView)value;
			// Clear uses OnClearComplete rather than this method, so clearing the list does not
			// notify SchemaManager per item.
			SchemaManager.OnRemove(tv);
		}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
	}
	//--------------------------------------------------------------------

	/// <summary>
	/// Represents the collection of the ViewRelation objects of a diagram.
	/// </summary>
	public class ViewRelationCollection : CollectionBase
	{
		private Diagram _schemaDiagram;
 
		//--------------------------------------------------------------------
		internal ViewRelationCollection(Diagram diagram)
		{
			_schemaDiagram = diagram;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// IList indexer - accesses the collection by index.
		/// </summary>
		public ViewRelation this[int index] {get {return (ViewRelation)List[index];}}
		//--------------------------------------------------------------------
		/// <summary>
		/// Determines the index of the object based on its Name property.
		/// </summary>
		/// <param name="name">The object name.</param>
		/// <returns>The index of the object.</returns>
		public int IndexOf(string name)
		{
			for (int i = 0; i < Count; i++)
			{
				if (string.Compare(this[i].Name, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
					return i;
			}
			return -1;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Determines the index of the specified object.
		/// </summary>
		/// <param name="viewRelation">The object to retrieve index of.</param>
		/// <returns>The index of the object.</returns>
		public int IndexOf(ViewRelation viewRelation)
		{
			for (int i = 0; i < Count; i++)
			{
				if (this[i] == viewRelation) return i;
			}
			return -1;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the ViewRelation object by its Name property.
		/// </summary>
		/// <param name="name">The Name property value to search for.</param>
		/// <returns>The corresponding ViewRelation object, or null if no object with this name
		/// could be found in the collection.</returns>
		public ViewRelation this[string name]
		{
			get
			{
				int i = IndexOf(name);
				return i == -1 ? null : this[i];
			}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// The only correct way of adding objects to the collection.
		/// </summary>
		/// <param name="obj">The object to be added to the collection.</param>
		public void Add(ViewRelation obj)
		{
			// Unlike TableViewCollection.Add, no diagram is set on the relation; it gets one
			// through AfterDeserialize.
			List.Add(obj);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Inserts an object into the collection at specified position. For internal use only.
		/// </summary>
		/// <param name="index">Position to insert the object at.</param>
		/// <param name="obj">The object to insert.</param>
		public void Insert(int index, ViewRelation obj)
		{
			List.Insert(index, obj);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Remove an object from the collection. For internal use only.
		/// </summary>
		/// <param name="obj">The object to remove.</param>
		public void Remove(ViewRelation obj)
		{
			List.Remove(obj);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Copies the elements of the collection to an array.
		/// </summary>
		/// <param name="array">The one-dimentional array that is the destination of the elements.</param>
		/// <param name="index">The zero-based index in the array at which copying begins.</param>
		public void CopyTo(ViewRelation[] array, int index)
		{
			List.CopyTo(array, index);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Determines whether the collection contains an object with the specified name.
		/// </summary>
		/// <param name="name">The name to check for.</param>
		/// <returns>true if the object is present in the collection, otherwise false.</returns>
		public bool Contains(string name)
		{
			return IndexOf(name) >= 0;
		}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
		/// <summary>
		/// Performs actions that should be taken in the client application after the object has
		/// been inserted successfully into the IList.
		/// </summary>
		/// <param name="index">The zero-based index at which value was inserted into the collection.</param>
		/// <param name="value">The ViewRelation object that was just inserted into the collection.</param>
		/// <remarks>This method encapsulates actions that should be taken after the object has been inserted
		/// successfully into the collecion. Updating of the schema storage is a primary example.
		/// The object passed in should not be considered usable in this method, as
		/// it might have been referenced by more than one collection. Thus triggering
		/// actions based on inspected property values of the object is not supported either.</remarks>
		protected override void OnInsertComplete(int index, object value)
		{
			ViewRelation vr = (ViewRelation)value;
			SchemaManager.OnAdd(vr);
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Performs actions that should be taken in the client application after the object has been
		/// removed successfully from the IList.
		/// </summary>
		/// <param name="index">The zero-based index at which value was removed from the collection.</param>
		/// <param name="value">The ViewRelation object that was just removed from the collection.</param>
		/// <remarks>This method encapsulates actions that should be taken after the object has been
		/// removed successfully from the collecion. Updating of the schema storage is a primary example.
		/// The object passed in should not be considered usable in this method, as
		/// it might have been referenced by more than one collection. Thus triggering
		/// actions based on inspected property values of the object is not supported either.</remarks>
		protected override void OnRemoveComplete(int index, object value)
		{
			ViewRelation vr = (ViewRelation)value;
			SchemaManager.OnRemove(vr);
		}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
	}
	//--------------------------------------------------------------------

	//--------------------------------------------------------------------
	/// <summary>
	/// A base class for database tables.
	/// </summary>
	public abstract class BaseTable
	{
		//--------------------------------------------------------------------
		private Schema _schema;
		/// <summary>
		/// May stay null when either of the shorter constructors is used.
		/// </summary>
		private C1DataRow _userObjPrototype;
		private bool _readOnly = false;
		private bool _allowAddNew = true;
		private bool _allowDelete = true;
		private ConstraintCollection _constraintsRecordLevel = new ConstraintCollection();
		private ConstraintCollection _constraintsFieldLevel = new ConstraintCollection();

		//--------------------------------------------------------------------
		protected BaseTable(Schema schema, C1DataRow userObjPrototype)
		{
			_schema = schema;
			_userObjPrototype = userObjPrototype;
		}

		//--------------------------------------------------------------------
		/// <summary>
		/// Creates an instance of BaseTable belonging to the specified schema.
		/// </summary>
		protected BaseTable(Schema schema)
		{
			_schema = schema;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Parameterless ctor. Default default constructor.
		/// </summary>
		protected BaseTable() {}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets or sets a value indicating whether modifying table data is allowed.
		/// </summary>
		[C1Description("BaseTable.ReadOnly", "Gets or sets a value indicating whether modifying table data is allowed.")]
		[C1Category("Data")]
		[XmlAttribute]
		[DefaultValue(false)]
		public bool ReadOnly
		{
			get {return _readOnly;}
			set
			{
				_readOnly = value;
				// Passes the owner schema, which is null for a table built through the
				// parameterless constructor.
				SchemaManager.Modify(_schema);
			}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the effective value of the ReadOnly property at
		/// run time.
		/// </summary>
		[C1Category("Misc")]
		[Browsable(false)]
		[C1Description("BaseTable.EffectiveReadOnly", "Gets the effective value of the ReadOnly property at run time.")]
		public virtual bool EffectiveReadOnly
		{
			// Subclasses may override this; the effective add and delete values below follow that
			// override.
			get {return ReadOnly;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets or sets a value indicating whether adding new rows to the table is allowed.
		/// </summary>
		[C1Description("BaseTable.AllowAddNew", "Gets or sets a value indicating whether adding new rows to the table is allowed.")]
		[C1Category("Data")]
		[XmlAttribute]
		[DefaultValue(true)]
		public virtual bool AllowAddNew
		{
			get {return _allowAddNew;}
			set
			{
				_allowAddNew = value;
				SchemaManager.Modify(_schema);
			}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the effective value of the AllowAddNew property at
		/// run time.
		/// </summary>
		[C1Category("Misc")]
		[Browsable(false)]
		[C1Description("BaseTable.EffectiveAllowAddNew", "Gets the effective value of the AllowAddNew property at run time.")]
		public virtual bool EffectiveAllowAddNew
		{
			// ReadOnly takes priority: a read-only table gives false even when AllowAddNew is
			// true.
			get {return AllowAddNew && !EffectiveReadOnly;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets or sets a value indicating whether deleting rows from the table is allowed.
		/// </summary>
		[C1Description("BaseTable.AllowDelete", "Gets or sets a value indicating whether deleting rows from the table is allowed.")]
		[C1Category("Data")]
		[XmlAttribute]
		[DefaultValue(true)]
		public virtual bool AllowDelete
		{
			get {return _allowDelete;}
			set
			{
				_allowDelete = value;
				SchemaManager.Modify(_schema);
			}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the effective value of the AllowDelete property at
		/// run time.
		/// </summary>
		[C1Category("Misc")]
		[Browsable(false)]
		[C1Description("BaseTable.EffectiveAllowDelete", "Gets the effective value of the AllowDelete property at run time.")]
		public virtual bool EffectiveAllowDelete
		{
			// Same rule as for AllowAddNew: deleting is off whenever the table is effectively
			// read-only.
			get {return AllowDelete && !EffectiveReadOnly;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the collection of record level constraints.
		/// </summary>
		[C1Category("Data")]
		[C1Description("BaseTable.ConstraintsRecordLevel", "Gets the collection of record level constraints.")]
		[CollectionElementType(typeof(ConstraintInfo))]
		[Editor(typeof(App.Data.Designer.ConstraintCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public virtual ConstraintCollection ConstraintsRecordLevel
		{
			// Get-only; the collection is created with the table and its contents are changed in
			// place.
			get {return _constraintsRecordLevel;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the collection of field level constraints.
		/// </summary>
		[C1Category("Data")]
		[C1Description("BaseTable.ConstraintsFieldLevel", "Gets the collection of field level constraints.")]
		[CollectionElementType(typeof(ConstraintInfo))]
		[Editor(typeof(App.Data.Designer.ConstraintCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public virtual ConstraintCollection ConstraintsFieldLevel
		{
			get {return _constraintsFieldLevel;}
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets or sets the table name.
		/// </summary>
		[C1Category("Data")]
		[C1Description("BaseTable.Name", "Gets or sets the table name.")]
		[XmlAttribute]
		public abstract string Name
		{
			get;
			set;
		}
		//--------------------------------------------------------------------
		/// <summary>
		/// Gets the name(s) of the table primary key field(s).
		/// </summary>
		[C1Category("Data")]
		[C1Description("BaseTable.PrimaryKey", "Gets the name(s) of the table primary key field(s).")]
		public abstract string PrimaryKey
		{
			get;
		}
		//--------------------------------------------------------------------
		//--------------------------------------------------------------------
		internal Schema OwnerSchema
		{
			get {return _schema;}
			// Setting this does not call SchemaManager.Modify.
			set {_schema = value;}
		}
		//--------------------------------------------------------------------
		internal C1DataRow RowPrototype
		{
			get {return _userObjPrototype;}
			set {_userObjPrototype = value;}
		}
		//--------------------------------------------------------------------
		protected internal virtual bool EffectiveAutoEndAddNew
		{
			// Off in the base class; subclasses override to turn it on.
			get {return false;}
		}
	}
	//--------------------------------------------------------------------
}
