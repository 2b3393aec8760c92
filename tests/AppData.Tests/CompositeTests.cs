/*
 * Checks a composite table that gives one row per order with its customer's fields. The
 * constructor builds a fresh SQLite file and the schema. In that schema the composite view is the
 * child of the customers' view and the parent of the details' view, both relations joined through
 * the composite's orders part. Each test calls Fill, which builds a new C1DataSet from the shared
 * schema, so a test's schema changes (a second connection, the join mode on lookup) apply to its
 * later fills.
 */
using System;
using System.IO;
using App.Data;
using App.Data.SchemaObjects;
using Xunit;

namespace AppData.Tests
{
	/// <summary>
	/// A composite table over Orders and Customers (one row per order, the customer looked up)
	/// in a data set with a view of it and a view of Order Details, over the Northwind subset
	/// (data/nwind.sql) in a temporary SQLite file with one more order that has no customer.
	/// </summary>
	public class CompositeTests : IDisposable
	{
		/// <summary>
		/// A GUID in the file name gives each test instance its own database, and Dispose deletes
		/// it.
		/// </summary>
		readonly string database = Path.Combine(Path.GetTempPath(), "appdata-" + Guid.NewGuid().ToString("N") + ".db");
		readonly Schema schema = new Schema();
		/// <summary>
		/// The composite's first view relation, kept so a test can switch its join mode; its Parent
		/// is the orders part that both composite relations below join through.
		/// </summary>
		CompositeDefRelation lookup;

		public CompositeTests()
		{
			// The extra statement adds order 10251 with a NULL CustomerID, bringing the orders to
			// four while leaving the customers unchanged.
			Northwind.CreateDatabase(database, "INSERT INTO Orders (OrderID, CustomerID, OrderDate) VALUES (10251, NULL, '1996-07-09 00:00:00');");
			Northwind.AddConnection(schema, database);

			DbTable customers = Northwind.AddTable(schema, "Customers", "CustomerID String", "CompanyName String", "City String");
			DbTable orders = Northwind.AddTable(schema, "Orders", "OrderID Int32", "CustomerID String", "OrderDate DateTime");
			DbTable details = Northwind.AddTable(schema, "Order Details", "OrderID Int32", "ProductID Int32", "Quantity Int16");
			// Marks ProductID as a key field of Order Details, so detail rows are told apart by
			// product within an order.
			details.Fields["ProductID"].PrimaryKey = true;
			SimpleRelation customerOrders = Northwind.AddRelation(customers, orders, "CustomerID");
			SimpleRelation orderDetails = Northwind.AddRelation(orders, details, "OrderID");

			CompositeTable composite = Northwind.AddOrdersCustomers(schema, customerOrders);
			// The cast requires the composite's first view relation to be the orders-to-customer
			// lookup; any other relation there makes it throw.
			lookup = (CompositeDefRelation)composite.CompositeTableDef.ViewRelations[0];
			// The orders member inside the composite; the relations below name it so details and
			// customers join on the orders' OrderID and CustomerID.
			TableView ordersPart = lookup.Parent;

			DataSetDef dataSet = new DataSetDef(schema);
			dataSet.Name = "Composite";
			TableView compositeView = Northwind.AddView(new TableView(dataSet, composite));
			// Sorting by OrderID fixes the row order the tests index into: row 0 is order 10248.
			compositeView.FillSort = "OrderID";
			TableView detailsView = Northwind.AddView(new TableView(dataSet, details));
			// Lifts the Orders-to-Order Details relation onto the composite as parent;
			// ParentTableView picks which member supplies the OrderID to join on.
			CompositeRelation compositeDetails = new CompositeRelation(orderDetails, composite, details);
			compositeDetails.Name = "OrdersCustomers_Details";
			compositeDetails.ParentTableView = ordersPart;
			ViewRelation relation = new ViewRelation(dataSet, compositeDetails);
			relation.Name = "OrderDetails";
			relation.Parent = compositeView;
			relation.Child = detailsView;
			// Here the composite is the child side, and ChildTableView picks the orders part whose
			// CustomerID matches the customer's key.
			CompositeRelation customersComposite = new CompositeRelation(customerOrders, customers, composite);
			customersComposite.Name = "Customers_OrdersCustomers";
			customersComposite.ChildTableView = ordersPart;
			relation = new ViewRelation(dataSet, customersComposite);
			relation.Name = "CustomerOrders";
			// The customers' view exists only as this relation's parent, and filling it is why the
			// Customers table holds all five customers, not only those with orders.
			relation.Parent = Northwind.AddView(new TableView(dataSet, customers));
			relation.Child = compositeView;
		}

		public void Dispose()
		{
			File.Delete(database);
		}

		/// <summary>
		/// A new data set per call, built from the schema as it stands at that moment.
		/// </summary>
		C1DataSet Fill()
		{
			C1DataSet dataSet = new C1DataSet(schema, "Composite");
			dataSet.Fill();
			return dataSet;
		}

		[Fact]
		public void CompositeFillsOneRowPerOrderWithItsCustomer()
		{
			C1DataSet dataSet = Fill();

			C1DataTable view = dataSet.GetTableView("OrdersCustomers");
			// Four rows: the three orders in the file plus 10251, which has no customer and stays
			// because the lookup keeps unmatched orders unless OuterJoinInManyToOne is turned off.
			Assert.Equal(4, view.Rows.Count);
			DataField[] fields = new DataField[view.Fields.Count];
			view.Fields.CopyTo(fields, 0);
			// The orders' fields come first, then the customer's fields other than the shared
			// CustomerID; first[4] below relies on City being fifth.
			Assert.Equal(new[] { "OrderID", "CustomerID", "OrderDate", "CompanyName", "City" }, Array.ConvertAll(fields, f => f.Name));
			C1DataRow first = view.Rows[0];
			Assert.Equal(10248, first["OrderID"]);
			Assert.Equal("BONAP", first["CustomerID"]);
			Assert.Equal("Bon app'", first["CompanyName"]);
			Assert.Equal("Marseille", first[4]);
			Assert.Equal("Alfreds Futterkiste", view.Rows[1]["CompanyName"]);
			Assert.Equal(new DateTime(1996, 7, 8), view.Rows.Find(10250)["OrderDate"]);
			// The member tables hold each order and customer once, the customers also of their own view.
			Assert.Equal(4, dataSet.GetTable("Orders").Rows.Count);
			Assert.Equal(5, dataSet.GetTable("Customers").Rows.Count);
		}

		[Fact]
		public void FilterOnTheCustomersFieldLimitsTheOrders()
		{
			C1DataSet dataSet = new C1DataSet(schema, "Composite");
			FilterConditions filter = new FilterConditions();
			// City comes from Customers, yet the condition limits the composite's order rows: only
			// order 10250's customer is in Eugene.
			filter.Add(new FilterCondition(schema.DataSetDefs["Composite"].TableViews["OrdersCustomers"], "City", "Eugene"));
			// Details only of that order, so that none lacks its order.
			filter.Add(new FilterCondition(schema.DataSetDefs["Composite"].TableViews["OrderDetails"], "OrderID", 10250));
			dataSet.Fill(filter);

			C1DataTable view = dataSet.GetTableView("OrdersCustomers");
			Assert.Equal(1, view.Rows.Count);
			Assert.Equal(10250, view.Rows[0]["OrderID"]);
		}

		[Fact]
		public void CompositeViewRelatesToOrderDetailsAndCustomers()
		{
			C1DataSet dataSet = Fill();
			C1DataRow order = dataSet.GetTableView("OrdersCustomers").Rows.Find(10249);

			C1DataRow[] details = order.GetChildRows("OrderDetails");
			Assert.Equal(new object[] { 5, 6 }, Array.ConvertAll(details, d => d["ProductID"]));
			Assert.Same(order, details[0].GetParentRow("OrderDetails"));
			// Order 10251 has no details, so GetChildRows gives an empty array.
			Assert.Empty(dataSet.GetTableView("OrdersCustomers").Rows.Find(10251).GetChildRows("OrderDetails"));

			// As the child of the customers' view.
			C1DataRow alfki = dataSet.GetTableView("Customers").Rows.Find("ALFKI");
			// ALFKI's one order is the same composite row object reached from either end of the
			// relation.
			Assert.Equal(new[] { order }, alfki.GetChildRows("CustomerOrders"));
			Assert.Same(alfki, order.GetParentRow("CustomerOrders"));
		}

		[Fact]
		public void TablesOnTwoConnectionsJoinOnlyWhereTheCompositeAllowsIt()
		{
			// A second connection with the same string and provider under another name; moving
			// Customers onto it makes the composite span two connections.
			Connection second = new Connection(schema);
			second.Name = "Customers";
			second.ConnectionType = ConnectionType.Custom;
			second.ConnectionString = schema.Connections[0].ConnectionString;
			second.CustomProviderInfo.AssemblyName = schema.Connections[0].CustomProviderInfo.AssemblyName;
			second.CustomProviderInfo.ConnectionTypeName = schema.Connections[0].CustomProviderInfo.ConnectionTypeName;
			schema.Connections.Add(second);
			((DbTable)schema.Tables["Customers"]).Connection = second;
			// Without AllowMultipleConnections, a composite whose members use different
			// connections is refused at fill with a SchemaException.
			Assert.Throws<SchemaException>(() => Fill());

			((CompositeTable)schema.Tables["OrdersCustomers"]).AllowMultipleConnections = true;
			C1DataTable view = Fill().GetTableView("OrdersCustomers");
			Assert.Equal(4, view.Rows.Count);
			Assert.Equal("Bon app'", view.Rows[0]["CompanyName"]);
			Assert.Equal("Great Lakes Food Market", view.Rows.Find(10250)["CompanyName"]);
			Assert.True(view.Rows.Find(10251).IsNull("CompanyName"));
		}

		[Fact]
		public void EditsReachTheOrdersTableAndTheCustomerFollows()
		{
			C1DataSet dataSet = Fill();
			C1DataTable view = dataSet.GetTableView("OrdersCustomers");
			C1DataRow edited = view.Rows.Find(10249);
			// Changing the key through the composite and ending the edit looks the customer up
			// again, so CompanyName follows the new CustomerID.
			edited["CustomerID"] = "BONAP";
			edited.EndEdit();
			Assert.Equal("Bon app'", edited["CompanyName"]);

			// A composite row added with an order key and a customer key becomes an Added row in
			// the Orders member table, and the customer's City is filled in from GREAL.
			C1DataRow row = view.AddNew();
			row["OrderID"] = 11000;
			row["CustomerID"] = "GREAL";
			row.EndEdit();
			Assert.Equal("Eugene", row["City"]);
			Assert.Equal(DataRowStateEnum.Added, row.RowState);
			C1DataRow order = dataSet.GetTable("Orders").Rows.Find(11000);
			Assert.Equal("GREAL", order["CustomerID"]);
			Assert.Equal(DataRowStateEnum.Added, order.RowState);
		}

		[Fact]
		public void OrderWithoutCustomerKeepsItsRowOnlyInAnOuterJoin()
		{
			C1DataRow order = Fill().GetTableView("OrdersCustomers").Rows.Find(10251);
			Assert.Equal(new DateTime(1996, 7, 9), order["OrderDate"]);
			Assert.True(order.IsNull("CompanyName"));
			Assert.True(order.IsNull("CustomerID"));

			// lookup is the relation object the schema holds, so switching it to an inner join
			// drops order 10251 on the next fill: three rows remain.
			lookup.OuterJoinInManyToOne = false;
			C1DataTable view = Fill().GetTableView("OrdersCustomers");
			Assert.Equal(3, view.Rows.Count);
			Assert.Null(view.Rows.Find(10251));
		}
	}
}
