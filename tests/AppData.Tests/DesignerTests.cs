/*
 * Drives designer screens from code: the import wizard against a fresh SQLite copy of the subset,
 * the data set definition page's handling of property edits, the NativeDbType converter and
 * SchemaChecker. Private handlers such as buttonOK_Click are run through Call and private controls
 * read through Member, so renaming those members breaks the tests only at run time.
 * WithMessageBoxes runs code that shows modal message boxes by closing each box from a timer and
 * collecting its strings. Each designer test opens a MainForm over its schema around the work.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using App.Data;
using App.Data.Designer.Gui;
using App.Data.SchemaObjects;
using Xunit;

namespace AppData.Tests
{
	/// <summary>
	/// The schema designer's screens: the import wizard against the Northwind subset in a
	/// temporary SQLite file, the data set definition page's edits, and the schema check.
	/// </summary>
	public class DesignerTests : IDisposable
	{
		/// <summary>
		/// Only tests that call MakeNorthwindSchema create the file; File.Delete raises nothing
		/// when it is absent.
		/// </summary>
		readonly string database = Path.Combine(Path.GetTempPath(), "designer-" + Guid.NewGuid().ToString("N") + ".db");

		public void Dispose()
		{
			File.Delete(database);
		}

		/// <summary>A schema with a connection to the subset and the table Customers with one field.</summary>
		Schema MakeNorthwindSchema()
		{
			// The wizard reads the tables from this file through the connection added next.
			Northwind.CreateDatabase(database);
			Schema schema = new Schema();
			Northwind.AddConnection(schema, database);
			// One field only, so the wizard still offers Customers, listing the fields it lacks.
			Northwind.AddTable(schema, "Customers", "CustomerID String");
			return schema;
		}

		static object Member(object obj, string name)
		{
			// Reads a private instance field by name; a wrong name gives null from GetField and
			// GetValue then throws NullReferenceException.
			return obj.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(obj);
		}

		static void Call(object obj, string name, params object[] args)
		{
			// Invokes a private instance method; an exception it throws arrives wrapped in
			// TargetInvocationException.
			obj.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(obj, args);
		}

		/// <summary>Runs the action, closing the message boxes it shows; returns their texts.</summary>
		static ArrayList WithMessageBoxes(Action action)
		{
			ArrayList texts = new ArrayList();
			// A Windows Forms timer ticks through the message loop that a modal box keeps pumping,
			// so the handler runs while action is blocked showing the box.
			Timer timer = new Timer();
			timer.Interval = 200;
			timer.Tick += delegate
			{
				// Boxes are recognised by their form type's name; every private string field of
				// the box is recorded, which is where the asserted message text is found.
				foreach (Form form in Application.OpenForms)
					if (form.GetType().Name.IndexOf("MessageBox", StringComparison.Ordinal) != -1)
					{
						foreach (FieldInfo field in form.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic))
							if (field.FieldType == typeof(string))
								texts.Add(field.GetValue(form));
						form.Close();
						// One box per tick; leaving the loop also keeps OpenForms from changing
						// under the enumeration after Close.
						break;
					}
			};
			timer.Start();
			try
			{
				action();
			}
			finally
			{
				// Stopped even when action throws, so no timer survives to close boxes in later
				// tests.
				timer.Stop();
				timer.Dispose();
			}
			return texts;
		}

		static void MoveAll(ImportNewObjectsCtrl page)
		{
			// Moves every node, as a user picking all would; always node 0, because Remove shifts
			// the rest down.
			while (page.AvailableTreeView.Nodes.Count > 0)
			{
				TreeNode node = page.AvailableTreeView.Nodes[0];
				node.Remove();
				page.SelectedTreeView.Nodes.Add(node);
			}
		}

		/// <summary>The context the property grid gives a field's converter.</summary>
		class FieldContext : ITypeDescriptorContext
		{
			/// <summary>
			/// Only Instance carries information for the converter; the other members return null
			/// or fixed values.
			/// </summary>
			public object Instance { get; set; }
			public IContainer Container => null;
			public PropertyDescriptor PropertyDescriptor => null;
			public void OnComponentChanged() {}
			public bool OnComponentChanging() => true;
			public object GetService(Type type) => null;
		}

		[Fact]
		public void NativeTypeShowsAsANameOfTheProvidersEnumeration()
		{
			Schema schema = new Schema();
			// NativeTypeTypeName names the enumeration whose member names the converter shows for
			// native type codes.
			Northwind.AddConnection(schema, database).CustomProviderInfo.NativeTypeTypeName = "System.Data.DbType";
			FieldContext context = new FieldContext { Instance = Northwind.AddTable(schema, "Products", "ProductID Int32").Fields[0] };
			TypeConverter converter = TypeDescriptor.GetProperties(context.Instance)["NativeDbType"].Converter;

			// 11 and 16 are the values of DbType.Int32 and DbType.String, so the converter maps
			// codes to names and back through that enumeration.
			Assert.Equal("Int32", converter.ConvertTo(context, null, 11, typeof(string)));
			Assert.Equal(16, converter.ConvertFrom(context, null, "String"));
		}

		[Fact]
		public void ImportAddsTheAbsentTablesFieldsAndRelations()
		{
			Schema schema = MakeNorthwindSchema();
			using (MainForm main = new MainForm(schema))
			using (ImportNewFieldsForm wizard = new ImportNewFieldsForm())
			{
				// The first OK reads the database and fills the fields page; an empty list means
				// it showed no message.
				wizard.Show();
				ImportNewObjectsCtrl fieldsPage = (ImportNewObjectsCtrl)Member(wizard, "importFieldsControl");
				ImportNewObjectsCtrl relationsPage = (ImportNewObjectsCtrl)Member(wizard, "importRelationsControl");
				ArrayList messages = WithMessageBoxes(delegate { Call(wizard, "buttonOK_Click", null, EventArgs.Empty); });
				Assert.Empty(messages);

				ArrayList listed = new ArrayList();
				foreach (TreeNode node in fieldsPage.AvailableTreeView.Nodes)
					listed.Add(node.Text);
				listed.Sort();
				// Sorted before comparing, since node order isn't checked; Customers is listed
				// though the schema has it, offering its ten absent fields.
				Assert.Equal(new object[] { "Customers", "Employees", "Order Details", "Orders", "Products" }, listed.ToArray());
				TreeNode customersNode = fieldsPage.AvailableTreeView.Nodes[listed.IndexOf("Customers")];
				Assert.Equal(10, customersNode.Nodes.Count);
				// The Tag is the schema's own table, so the imported fields join it rather than a
				// new table.
				Assert.Same(schema.Tables["Customers"], customersNode.Tag);

				MoveAll(fieldsPage);
				// Each OK moves the wizard on: after the fields step the relations page offers
				// four relations, and the last OK applies them.
				Call(wizard, "buttonOK_Click", null, EventArgs.Empty);
				Assert.Equal(4, relationsPage.AvailableTreeView.Nodes.Count);
				MoveAll(relationsPage);
				Call(wizard, "buttonOK_Click", null, EventArgs.Empty);
			}

			// Customers plus four imported tables; Customers now has its one field and the ten
			// imported.
			Assert.Equal(5, schema.Tables.Count);
			Assert.Equal(11, schema.Tables["Customers"].Fields.Count);
			DbTable details = (DbTable)schema.Tables["Order Details"];
			Assert.Equal("Order Details", details.DbTableName);
			Assert.Same(schema.Connections[0], details.Connection);
			// Both key columns of Order Details become key fields; the column types, sizes and
			// nullability come over as Type, MaxLength and AllowDbNull.
			Assert.True(details.Fields["OrderID"].PrimaryKey && details.Fields["ProductID"].PrimaryKey);
			Assert.False(details.Fields["Quantity"].PrimaryKey);
			Assert.Equal(typeof(short), details.Fields["Quantity"].Type);
			Assert.Equal(40, schema.Tables["Products"].Fields["ProductName"].MaxLength);
			Assert.False(schema.Tables["Products"].Fields["ProductName"].AllowDbNull);

			Assert.Equal(4, schema.Relations.Count);
			// The relation's name is built from the parent and child table names, as this one
			// shows.
			SimpleRelation relation = (SimpleRelation)schema.Relations["Orders - Order Details"];
			Assert.Same(schema.Tables["Orders"], relation.Parent);
			Assert.Same(details, relation.Child);
			Assert.Single(relation.Joins);
			Assert.Same(schema.Tables["Orders"].Fields["OrderID"], relation.Joins[0].ParentField);
			Assert.Same(details.Fields["OrderID"], relation.Joins[0].ChildField);
			Assert.True(schema.Modified);
		}

		[Fact]
		public void ImportReportsAConnectionWithoutType()
		{
			Schema schema = MakeNorthwindSchema();
			// A connection of type None makes the first OK show Consts.SC_ERR_NO_CONN_TYPE and
			// keeps the fields page hidden.
			schema.Connections[0].ConnectionType = ConnectionType.None;
			using (MainForm main = new MainForm(schema))
			using (ImportNewFieldsForm wizard = new ImportNewFieldsForm())
			{
				wizard.Show();
				ArrayList messages = WithMessageBoxes(delegate { Call(wizard, "buttonOK_Click", null, EventArgs.Empty); });
				Assert.Contains(Consts.SC_ERR_NO_CONN_TYPE, messages.ToArray());
				Assert.False(((ImportNewObjectsCtrl)Member(wizard, "importFieldsControl")).Visible);
			}
		}

		/// <summary>A property grid item for one property, as the grid reports an edit.</summary>
		class ChangedItem : GridItem
		{
			/// <summary>
			/// Only the descriptor matters; the other members return null or fixed values.
			/// </summary>
			readonly PropertyDescriptor descriptor;
			public ChangedItem(PropertyDescriptor descriptor) { this.descriptor = descriptor; }
			public override GridItemCollection GridItems { get { return null; } }
			public override GridItemType GridItemType { get { return GridItemType.Property; } }
			public override string Label { get { return descriptor.Name; } }
			public override GridItem Parent { get { return null; } }
			public override PropertyDescriptor PropertyDescriptor { get { return descriptor; } }
			public override object Value { get { return null; } }
			public override bool Select() { return true; }
		}

		[Fact]
		public void DataSetDefPageRejectsADuplicateNameAndMarksOtherEditsModified()
		{
			Schema schema = new Schema();
			DataSetDef first = new DataSetDef(schema);
			first.Name = "Customers";
			// A second definition whose name differs from the first rename only in case.
			DataSetDef second = new DataSetDef(schema);
			second.Name = "Orders";
			using (MainForm main = new MainForm(schema))
			{
				DataSetDefDesignerCtrl page = main.DataSetDefDesigner;
				// The page and its diagram designer open on the first definition.
				Assert.Same(first, page.SchemaObject);
				Assert.Same(first, page.DiagramDesigner.SchemaObject);

				// The property is set first and the page is then told of it with the old value
				// Customers, as the grid does; "orders" clashes with "Orders" regardless of case,
				// so a message shows and the old name returns.
				first.Name = "orders";
				schema.Modified = false;
				PropertyValueChangedEventArgs rename = new PropertyValueChangedEventArgs(new ChangedItem(TypeDescriptor.GetProperties(first)["Name"]), "Customers");
				ArrayList messages = WithMessageBoxes(delegate { Call(page, "diagramProperties_PropertyValueChanged", null, rename); });
				Assert.NotEmpty(messages);
				Assert.Equal("Customers", first.Name);

				first.Name = "Products";
				schema.Modified = false;
				// The same event args are sent again; this time the name is unique, so it stays
				// and the schema is marked modified.
				messages = WithMessageBoxes(delegate { Call(page, "diagramProperties_PropertyValueChanged", null, rename); });
				Assert.Empty(messages);
				Assert.Equal("Products", first.Name);
				Assert.True(schema.Modified);

				schema.Modified = false;
				// A change to any other property, here with no old value, marks the schema
				// modified too.
				PropertyValueChangedEventArgs edit = new PropertyValueChangedEventArgs(new ChangedItem(TypeDescriptor.GetProperties(first)["CacheProperties"]), null);
				Call(page, "diagramProperties_PropertyValueChanged", null, edit);
				Assert.True(schema.Modified);
			}
		}

		/// <summary>
		/// Check returns whether the schema passes; Codes lists what it recorded, in order.
		/// </summary>
		static ArrayList Codes(Schema schema, out bool valid)
		{
			SchemaChecker checker = new SchemaChecker();
			valid = checker.Check(schema);
			return checker.Codes;
		}

		[Fact]
		public void SchemaCheckerReportsTheRulesASchemaBreaks()
		{
			Schema schema = new Schema();
			Connection connection = new Connection(schema);
			connection.Name = "Main";
			connection.ConnectionString = "Data Source=x.db";
			schema.Connections.Add(connection);
			DbTable customers = new DbTable(schema);
			customers.Name = "Customers";
			customers.DbTableName = "Customers";
			customers.Connection = connection;
			DbTableField id = new DbTableField(customers);
			id.Name = "CustomerID";
			id.PrimaryKey = true;
			bool valid;
			// A complete minimal schema: one connection and one table with a key field. Even a
			// valid schema records codes.
			Assert.Equal(new object[] { 0, 71 }, Codes(schema, out valid).ToArray());
			Assert.True(valid);

			// A bound table without its database table, a table without key, a second table of
			// the same name (without fields: a warning), a relation without ends or joins.
			customers.DbTableName = "";
			new DbTableField(customers).Name = "Name";
			id.PrimaryKey = false;
			DbTable twin = new DbTable(schema);
			// Differs from Customers only in case, yet the check reports the name as not unique.
			twin.Name = "customers";
			twin.DbTableName = "Customers";
			twin.Connection = connection;
			// A relation with neither ends nor joins.
			SimpleRelation relation = new SimpleRelation(schema);
			relation.Name = "Loose";
			SchemaChecker checker = new SchemaChecker();
			Assert.False(checker.Check(schema));
			// The whole sequence is compared, so a change in the order the checker visits objects
			// fails the test.
			Assert.Equal(new object[] { 0, 1, 18, 3, 19, 1, 18, 59, 60, 43, 45, 46, 65, 66, 71 }, checker.Codes.ToArray());
			// FormatWarning turns the entry at a Codes index into text: here index 1 is the table
			// heading, 2 the uniqueness warning, and the last the totals line.
			Assert.Equal("Table: Customers", Consts.FormatWarning(checker, 1));
			Assert.Equal("Table name Customers is not unique", Consts.FormatWarning(checker, 2));
			Assert.Equal("Total 6 error(s), 2 warning(s)", Consts.FormatWarning(checker, checker.Codes.Count - 1));
		}
	}
}
