using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.Drawing.Design;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using App.Data.Design;
using App.Data.Designer.Gui;
using App.Data.SchemaObjects;
using C1.Util.Xml.Serialization;

namespace App.Data.Designer
{
	/// <summary>
	/// Base of the property editors that pick the value from a list that drops down under the
	/// property: the items are those of GetItems that the property can hold, "(None)" first for
	/// an object reference; a click on an item sets it.
	/// </summary>
	internal abstract class ListEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.DropDown;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			IWindowsFormsEditorService service = provider == null ? null
				: (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
			if (context == null || context.Instance == null || service == null)
				return value;
			ListBox list = new ListBox();
			list.BorderStyle = BorderStyle.None;
			foreach (object item in GetListItems(context))
				list.Items.Add(item);
			list.SelectedItem = value == null ? Consts.NoneLabel : value;
			list.Click += delegate { service.CloseDropDown(); };
			service.DropDownControl(list);
			if (list.SelectedItem == null)
				return value;
			return Equals(list.SelectedItem, Consts.NoneLabel) && !(value is string) ? null : list.SelectedItem;
		}

		/// <summary>The items offered for the property of the context's object.</summary>
		internal ArrayList GetListItems(ITypeDescriptorContext context)
		{
			ArrayList items = new ArrayList();
			Type type = context.PropertyDescriptor.PropertyType;
			if (type != typeof(string))
				items.Add(Consts.NoneLabel);
			IEnumerable source = GetItems(context.Instance, context.PropertyDescriptor);
			if (source != null)
				foreach (object item in source)
					if (type.IsInstanceOfType(item))
						items.Add(item);
			return items;
		}

		protected abstract IEnumerable GetItems(object instance, PropertyDescriptor property);

		/// <summary>The schema an object belongs to (its Schema or OwnerSchema), else the schema of the designer window.</summary>
		protected static Schema SchemaOf(object instance)
		{
			Schema schema = Member(instance, "Schema") as Schema;
			if (schema == null)
				schema = Member(instance, "OwnerSchema") as Schema;
			return schema == null ? MainForm.CurrentSchema : schema;
		}

		/// <summary>
		/// The object that the property's LookupSource names: that member of the object or,
		/// where it has none, of its owner (the join's relation, the field's table view).
		/// </summary>
		protected static object LookUp(object instance, PropertyDescriptor property)
		{
			LookupSourceAttribute source = (LookupSourceAttribute)property.Attributes[typeof(LookupSourceAttribute)];
			if (source == null)
				return null;
			for (object owner = instance; owner != null; owner = Owner(owner))
			{
				object found = Member(owner, source.Source);
				if (found != null)
					return found;
			}
			return null;
		}

		private static object Owner(object instance)
		{
			if (instance is JoinCondition)
				return ((JoinCondition)instance).Owner.Relation;
			if (instance is TableViewField)
				return ((TableViewField)instance).TableView;
			return null;
		}

		/// <summary>The value of the object's property of that name (public or not), or null.</summary>
		protected static object Member(object instance, string name)
		{
			foreach (PropertyInfo property in instance.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic))
				if (property.Name == name && property.GetIndexParameters().Length == 0)
					return property.GetValue(instance, null);
			return null;
		}
	}

	/// <summary>Picks the connection of a table from the schema's connections.</summary>
	internal class ConnectionEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			return SchemaOf(instance).Connections;
		}
	}

	/// <summary>Picks the database table a table is bound to, from the tables of its connection's database.</summary>
	internal class DBTableNameEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			Connection connection = ((DbTable)instance).Connection;
			if (connection == null)
				return null;
			ArrayList names = new ArrayList();
			foreach (DataTable table in ReadDatabase(connection).Tables)
				names.Add(table.TableName);
			return names;
		}

		internal static DataSet ReadDatabase(Connection connection)
		{
			SchemaImporter importer = new SchemaImporter(connection.Schema, connection.ConnectionType);
			importer.Open(connection.ConnectionString);
			return importer.InternalDataSet;
		}
	}

	/// <summary>
	/// Picks the database field a field is bound to, from the columns of its table's database
	/// table or, for an SQL-based table, of its select command.
	/// </summary>
	internal class DBFieldNameEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			DbTable table = ((DbTableField)instance).Table as DbTable;
			if (table == null || table.Connection == null)
				return null;
			ArrayList names = new ArrayList();
			if (table.DataMode == DataModeEnum.SqlBased)
			{
				DataTable columns = SchemaImporter.GetDataTableSchema(table, null, table.SelectCommandType);
				if (columns != null)
					foreach (DataRow column in columns.Rows)
						names.Add(column["ColumnName"]);
			}
			else
			{
				DataTable dbTable = DBTableNameEditor.ReadDatabase(table.Connection).Tables[table.DbTableName];
				if (dbTable != null)
					foreach (DataColumn column in dbTable.Columns)
						names.Add(column.ColumnName);
			}
			return names;
		}
	}

	/// <summary>Picks the .NET type of a field by its name.</summary>
	internal class FieldTypeEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			ArrayList names = new ArrayList();
			for (int i = 0; i < FieldTypes.DotNetFieldTypes.Count; i++)
				names.Add(FieldTypes.DotNetFieldTypes.GetTypeNameAt(i));
			return names;
		}
	}

	/// <summary>Edits the constraints of a field or table: adds, removes and sets ConstraintInfo objects.</summary>
	internal class ConstraintCollectionEditor : CollectionEditor
	{
		public ConstraintCollectionEditor(Type type) : base(type) {}

		protected override Type CreateCollectionItemType()
		{
			return typeof(ConstraintInfo);
		}
	}

	/// <summary>Edits the calculations of a field: adds, removes and sets FieldCalculationInfo objects.</summary>
	internal class CalculationCollectionEditor : CollectionEditor
	{
		public CalculationCollectionEditor(Type type) : base(type) {}

		protected override Type CreateCollectionItemType()
		{
			return typeof(FieldCalculationInfo);
		}
	}

	/// <summary>Picks a table of the schema.</summary>
	internal class EntityEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			return SchemaOf(instance).Tables;
		}
	}

	/// <summary>Picks a field of the table that the property's LookupSource names.</summary>
	internal class EntityFieldEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			Table table = LookUp(instance, property) as Table;
			return table == null ? null : table.Fields;
		}
	}

	/// <summary>Picks a table view of the composite table that the property's LookupSource names.</summary>
	internal class DiagramEntityEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			CompositeTable table = LookUp(instance, property) as CompositeTable;
			return table == null ? null : table.CompositeTableDef.TableViews;
		}
	}

	/// <summary>Picks a field of a table view of the field's composite table.</summary>
	internal class DiagramFieldEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			CompositeTable table = ((TableField)instance).Table as CompositeTable;
			if (table == null)
				return null;
			ArrayList fields = new ArrayList();
			foreach (TableView view in table.CompositeTableDef.TableViews)
				fields.AddRange(view.Fields);
			return fields;
		}
	}

	/// <summary>Picks a relation of the schema.</summary>
	internal class RelationshipEditor : ListEditor
	{
		protected override IEnumerable GetItems(object instance, PropertyDescriptor property)
		{
			return SchemaOf(instance).Relations;
		}
	}

	/// <summary>
	/// Converts the native database type of a field between its number and the name of that
	/// member of the provider's type enumeration (OleDbType, SqlDbType or the custom provider's
	/// NativeTypeTypeName), and offers those names.
	/// </summary>
	public class FieldNativeDBTypeConverter : StringConverter
	{
		public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			return new StandardValuesCollection(Enum.GetNames(NativeTypeOf(context)));
		}

		public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			string text = value as string;
			if (text == null)
				return base.ConvertFrom(context, culture, value);
			int number;
			if (int.TryParse(text, System.Globalization.NumberStyles.Integer, culture, out number))
				return number;
			return Convert.ToInt32(Enum.Parse(NativeTypeOf(context), text, true));
		}

		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(string) && value is int)
			{
				Type native = NativeTypeOf(context);
				return Enum.IsDefined(native, value) ? Enum.GetName(native, value) : ((int)value).ToString(culture);
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}

		/// <summary>The native type enumeration of the connection of the field being edited (OleDbType without one).</summary>
		private static Type NativeTypeOf(ITypeDescriptorContext context)
		{
			Field field = context == null ? null : context.Instance as Field;
			Connection connection = field == null ? null : field.Connection;
			if (connection != null && connection.ConnectionType == ConnectionType.SqlClient)
				return typeof(SqlDbType);
			if (connection != null && connection.ConnectionType == ConnectionType.Custom)
			{
				CustomProviderInfo provider = connection.CustomProviderInfo;
				Type native = Type.GetType(provider.NativeTypeTypeName);
				if (native == null)
					native = Type.GetType(provider.NativeTypeTypeName + ", " + provider.AssemblyName);
				if (native == null)
					native = typeof(DbType).Assembly.GetType(provider.NativeTypeTypeName);
				if (native != null && native.IsEnum)
					return native;
			}
			return typeof(System.Data.OleDb.OleDbType);
		}
	}
}
