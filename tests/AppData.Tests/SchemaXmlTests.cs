/*
 * Saves schemas to XML and loads them back with Schema.Save and Schema.Load over UTF-8 memory
 * streams, checking that values, type tags and references between objects survive. MakeSchema
 * builds one schema in code covering a connection, fields with constraints and calculations,
 * simple and composite relations, a composite table and a data set, and most tests start from it.
 * Other tests cover unique names, which values are written, unknown elements, cloning a field into
 * another table, and the string form of SerializableConnections.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using App.Data;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;
using Xunit;

namespace AppData.Tests
{
	public class SchemaXmlTests
	{
		/// <summary>
		/// A schema with a connection, two database tables with keys, a constraint and a
		/// calculation, a simple relation, a composite table over a view of Customers with a
		/// composite relation to Orders, and a data set with two views and a view relation.
		/// </summary>
		static Schema MakeSchema()
		{
			Schema schema = new Schema();
			Connection connection = new Connection(schema);
			connection.Name = "Main";
			connection.ConnectionString = "Data Source=nw.db";
			connection.ConnectionType = ConnectionType.Custom;
			// NameQuote gets a non-default value, so the round trip shows that dialect settings
			// are written and read back.
			connection.SqlDialectInfo.NameQuote = SqlQuoteEnum.DoubleQuote;
			connection.CustomProviderInfo.AssemblyName = "Mono.Data.Sqlite";
			schema.Connections.Add(connection);

			// AddTable makes the first listed field the key: CustomerID here, and OrderID for
			// Orders.
			DbTable customers = Northwind.AddTable(schema, "Customers", "CustomerID String", "CompanyName String");
			TableField company = customers.Fields["CompanyName"];
			company.Constraints.Add(new ConstraintInfo());
			company.Constraints[0].Expression = "Len(CompanyName) > 0";
			company.Constraints[0].ErrorDescription = "Company name required";

			DbTable orders = Northwind.AddTable(schema, "Orders", "OrderID Int32", "CustomerID String", "Total Decimal");
			// UpdateRefreshMode differs from its default, so it is written as an attribute.
			orders.UpdateRefreshMode = TableUpdateRefreshModeEnum.Always;
			TableField total = orders.Fields["Total"];
			total.Calculations.Add(new FieldCalculationInfo());
			total.Calculations[0].Expression = "OrderID * 2";
			total.Calculations[0].FireEvent = true;

			SimpleRelation relation = Northwind.AddRelation(customers, orders, "CustomerID");
			relation.DeleteCascadeRule = ReferentialIntegrityRuleEnum.Cascade;

			CompositeTable composite = new CompositeTable(schema);
			composite.Name = "CustomerList";
			CompositeDefView compositeView = new CompositeDefView(composite.CompositeTableDef, customers);
			compositeView.Name = "Cust";
			TableViewField viewField = new TableViewField(compositeView);
			viewField.Name = "CompanyName";
			viewField.TableField = company;
			CompositeTableField compositeField = new CompositeTableField(composite);
			compositeField.Name = "Company";
			compositeField.TableViewField = viewField;
			// The composite relation wraps the simple Customers_Orders relation, with the Cust
			// view standing in as its parent side.
			CompositeRelation compositeRelation = new CompositeRelation(relation, composite, orders);
			compositeRelation.Name = "CustomerList_Orders";
			compositeRelation.ParentTableView = compositeView;

			DataSetDef dataSet = new DataSetDef(schema);
			dataSet.Name = "CustOrders";
			dataSet.CacheProperties.PoolSize = 3;
			TableView customersView = new TableView(dataSet, customers);
			customersView.Name = "Customers";
			customersView.FillSort = "CompanyName";
			TableView ordersView = new TableView(dataSet, orders);
			ordersView.Name = "Orders";
			ordersView.DataAccessMode = DataAccessModeEnum.VirtualAutomatic;
			ordersView.DesignInfo.Left = 120;
			// The data set's relation reuses the schema's simple relation between the Customers
			// and Orders views.
			ViewRelation viewRelation = new ViewRelation(dataSet, relation);
			viewRelation.Parent = customersView;
			viewRelation.Child = ordersView;
			return schema;
		}

		static string Save(Schema schema)
		{
			// The bytes are decoded as UTF-8 text so tests can compare saved XML strings and edit
			// them with Replace.
			MemoryStream stream = new MemoryStream();
			schema.Save(stream);
			return Encoding.UTF8.GetString(stream.ToArray());
		}

		static Schema Load(string xml)
		{
			return Schema.Load(new MemoryStream(Encoding.UTF8.GetBytes(xml)));
		}

		[Fact]
		public void SchemaMadeInCodeSavesAndLoadsBack()
		{
			string xml = Save(MakeSchema());
			Schema schema = Load(xml);

			// Every saved value comes back: saving the loaded schema gives the same XML.
			Assert.Equal(xml, Save(schema));

			// A loaded schema starts unmodified, and the Modified flag is not written to the XML.
			Assert.False(schema.Modified);
			Assert.DoesNotContain("Modified", xml);
			Assert.Equal("Data Source=nw.db", schema.Connections["Main"].ConnectionString);
			Assert.Equal(SqlQuoteEnum.DoubleQuote, schema.Connections["Main"].SqlDialectInfo.NameQuote);
			// Back-references such as the dialect's Connection are restored on load, not just
			// plain values.
			Assert.Same(schema.Connections["Main"], schema.Connections["Main"].SqlDialectInfo.Connection);
			Assert.Equal("Mono.Data.Sqlite", schema.Connections["Main"].CustomProviderInfo.AssemblyName);
			DbTable customers = (DbTable)schema.Tables["Customers"];
			DbTable orders = (DbTable)schema.Tables["Orders"];
			// The XML stores the connection by name, as the test of default values shows, and
			// loading resolves that name to the same Connection object.
			Assert.Same(schema.Connections["Main"], orders.Connection);
			// PrimaryKey is taken from the field marked as key, and Type from the DataType string
			// Decimal.
			Assert.Equal("OrderID", orders.PrimaryKey);
			Assert.Same(orders, orders.Fields["Total"].Table);
			Assert.Equal(typeof(decimal), orders.Fields["Total"].Type);
			Assert.Equal("OrderID * 2", orders.Fields["Total"].Calculations[0].Expression);
			Assert.True(orders.Fields["Total"].Calculations[0].FireEvent);
			Assert.Equal("Company name required", customers.Fields["CompanyName"].Constraints[0].ErrorDescription);
			Assert.Equal(TableUpdateRefreshModeEnum.Always, orders.UpdateRefreshMode);

			SimpleRelation relation = (SimpleRelation)schema.Relations["Customers_Orders"];
			Assert.Same(customers, relation.Parent);
			// The join fields come back as the field objects of the loaded tables themselves, not
			// copies.
			Assert.Same(customers.Fields["CustomerID"], relation.Joins[0].ParentField);
			Assert.Same(orders.Fields["CustomerID"], relation.Joins[0].ChildField);

			CompositeTable composite = (CompositeTable)schema.Tables["CustomerList"];
			TableView compositeView = composite.CompositeTableDef.TableViews["Cust"];
			Assert.IsType<CompositeDefView>(compositeView);
			Assert.Same(customers, compositeView.Table);
			Assert.Same(compositeView.Fields["CompanyName"], ((CompositeTableField)composite.Fields["Company"]).TableViewField);
			CompositeRelation compositeRelation = (CompositeRelation)schema.Relations["CustomerList_Orders"];
			Assert.Same(relation, compositeRelation.SimpleRelation);
			Assert.Same(compositeView, compositeRelation.ParentTableView);

			DataSetDef dataSet = schema.DataSetDefs["CustOrders"];
			Assert.Equal(3, dataSet.CacheProperties.PoolSize);
			ViewRelation viewRelation = dataSet.ViewRelations[0];
			Assert.Same(relation, viewRelation.Relation);
			Assert.Same(dataSet.TableViews["Customers"], viewRelation.Parent);
			// The child view is reached through the view relation, which also shows that it kept
			// its access mode and DesignInfo.
			Assert.Same(orders, viewRelation.Child.Table);
			Assert.Equal(DataAccessModeEnum.VirtualAutomatic, viewRelation.Child.DataAccessMode);
			Assert.Equal(120, viewRelation.Child.DesignInfo.Left);
		}

		[Fact]
		public void NamesTakenInTheSchemaAreMadeUnique()
		{
			Schema schema = MakeSchema();
			// A schema built in code counts as modified, unlike one that was just loaded.
			Assert.True(schema.Modified);
			DbTable second = new DbTable(schema);
			// Customers is taken, so the prefix Customers_ gets counter 1. Naming the Orders table
			// itself Orders gives Orders back, because an object does not clash with its own name.
			second.Name = Schema.GetUniqueName(schema.Tables, "Customers_", "Customers", second);
			Assert.Equal("Customers_1", second.Name);
			Assert.Equal("Orders", Schema.GetUniqueName(schema.Tables, "Orders_", "Orders", schema.Tables["Orders"]));

			// A view named as another view of its data set gets a free name.
			DataSetDef dataSet = schema.DataSetDefs["CustOrders"];
			TableView view = new TableView(dataSet, second);
			// Setting Name on a view renames it when it clashes within its data set, compared
			// without regard to case: customers meets Customers and becomes customers1.
			view.Name = "customers";
			Assert.Equal("customers1", view.Name);
		}

		[Fact]
		public void DefaultValuesAreLeftOutAndHiddenMembersNotWritten()
		{
			string xml = Save(MakeSchema());
			XmlDocument document = new XmlDocument();
			document.LoadXml(xml);
			XmlElement orders = (XmlElement)document.SelectSingleNode("/Schema/Tables/DbTable[@Name='Orders']");
			// UpdateRefreshMode differs from its DefaultValue, UpdateLocateMode does not.
			Assert.Equal("Always", orders.GetAttribute("UpdateRefreshMode"));
			Assert.False(orders.HasAttribute("UpdateLocateMode"));
			// The connection is stored by name; the Hidden Connection property is not written.
			Assert.Equal("Main", orders.GetAttribute("ConnectionName"));
			Assert.Null(orders.SelectSingleNode("Connection"));
		}

		[Fact]
		public void StoredTypeTagsMapToTheirClasses()
		{
			// The tags C1.Data.DbTableField and dbtable both load as DbTableField, complex loads
			// as CompositeTableField, and the inner CompositeTableDef element is read through its
			// C1.Data tag.
			string xml =
				"<?xml version=\"1.0\" encoding=\"utf-8\"?>" +
				"<Schema><Tables>" +
				"<DbTable Name=\"Shippers\"><Fields>" +
				"<C1.Data.DbTableField Name=\"ShipperID\" PrimaryKey=\"True\" />" +
				"<dbtable Name=\"Phone\" />" +
				"</Fields></DbTable>" +
				"<CompositeTable Name=\"ShipperList\">" +
				"<CompositeTableDef><C1.Data.CompositeTableDef CompositeTableName=\"ShipperList\"><TableViews><CompositeDefView Name=\"S\" TableName=\"Shippers\" /></TableViews></C1.Data.CompositeTableDef></CompositeTableDef>" +
				"<Fields><complex Name=\"Phone\" TableViewName=\"S\" /></Fields>" +
				"</CompositeTable>" +
				"</Tables></Schema>";
			Schema schema = Load(xml);

			Table shippers = schema.Tables["Shippers"];
			Assert.IsType<DbTableField>(shippers.Fields[0]);
			Assert.IsType<DbTableField>(shippers.Fields[1]);
			Assert.Equal("ShipperID", shippers.PrimaryKey);
			CompositeTable list = (CompositeTable)schema.Tables["ShipperList"];
			Assert.IsType<CompositeTableDef>(list.CompositeTableDef);
			// The composite view's TableName, Shippers, resolves to the loaded table, and the def
			// points back to its composite table.
			Assert.Same(list, list.CompositeTableDef.CompositeTable);
			Assert.Same(shippers, list.CompositeTableDef.TableViews["S"].Table);
			Assert.IsType<CompositeTableField>(list.Fields["Phone"]);
			// Saved again, each type is written under its first tag.
			XmlDocument saved = new XmlDocument();
			saved.LoadXml(Save(schema));
			// Both fields come back under dbtable, so the longer tag is read but never written.
			Assert.Equal(2, saved.SelectNodes("/Schema/Tables/DbTable/Fields/dbtable").Count);
			// The def is written as a CompositeTableDef element inside the CompositeTableDef
			// property element.
			Assert.NotNull(saved.SelectSingleNode("/Schema/Tables/CompositeTable/CompositeTableDef/CompositeTableDef"));
		}

		[Fact]
		public void UnknownElementIsReported()
		{
			// Renaming Joins makes the loader throw an XmlException that names the tag and the
			// type being read.
			string xml = Save(MakeSchema()).Replace("<Joins>", "<Joints>").Replace("</Joins>", "</Joints>");
			XmlException error = Assert.Throws<XmlException>(() => Load(xml));
			Assert.Equal("Unknown element 'Joints' in SimpleRelation.", error.Message);

			// The OrderID field element is given an unregistered tag. The message names the
			// enclosing Fields element instead of a type.
			xml = Save(MakeSchema()).Replace("<dbtable PrimaryKey=\"True\" AllowDbNull=\"False\" Name=\"OrderID\"", "<memo Name=\"OrderID\"");
			error = Assert.Throws<XmlException>(() => Load(xml));
			Assert.Equal("Unknown element 'memo' in Fields.", error.Message);
		}

		[Fact]
		public void FieldClonedForAnotherTableCarriesItsSettings()
		{
			Schema schema = MakeSchema();
			TableField company = schema.Tables["Customers"].Fields["CompanyName"];
			Table orders = schema.Tables["Orders"];

			// CloneForTable adds the copy to the target table's Fields under the same name.
			TableField clone = company.CloneForTable(orders);

			Assert.NotSame(company, clone);
			Assert.Same(orders, clone.Table);
			Assert.Same(clone, orders.Fields["CompanyName"]);
			Assert.Equal(typeof(string), clone.Type);
			Assert.Equal("Company name required", clone.Constraints[0].ErrorDescription);
			// Constraints are copied item by item, not shared between the original and the clone.
			Assert.NotSame(company.Constraints[0], clone.Constraints[0]);
		}

		[Fact]
		public void ConnectionsRoundTripThroughAString()
		{
			Schema schema = MakeSchema();
			Connection second = new Connection(schema);
			second.Name = "Archive";
			// The angle brackets check that the connection string survives being written into XML.
			second.ConnectionString = "Data Source=old.db; Mode=<read>";
			schema.Connections.Add(second);

			// Only the connection collection is written, and FromXmlString rebuilds it against the
			// given schema.
			string xml = new SerializableConnections(schema.Connections).ToXmlString();
			ConnectionCollection connections = SerializableConnections.FromXmlString(xml, schema);

			Assert.Equal(2, connections.Count);
			Assert.Equal(ConnectionType.Custom, connections["Main"].ConnectionType);
			// Index 1 is Archive, so the order of the connections is kept.
			Assert.Equal("Data Source=old.db; Mode=<read>", connections[1].ConnectionString);
			Assert.Same(connections["Main"], connections["Main"].SqlDialectInfo.Connection);
			Assert.Equal(SqlQuoteEnum.DoubleQuote, connections["Main"].SqlDialectInfo.NameQuote);
			// An empty string gives null, not an empty collection.
			Assert.Null(SerializableConnections.FromXmlString("", schema));
		}
	}
}
