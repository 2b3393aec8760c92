/*
 * Fills a data set named CustOrders over Customers, Orders and Order Details from a fresh SQLite
 * copy per test, then checks rows, sorting, relations, filters, failures, Windows Forms binding
 * and virtual access modes. MakeSchema builds the schema once per test instance; Fill makes a new
 * C1DataSet from it each call, so a test that changes the schema affects only its own later fills.
 * The asserts rely on the file's five customers, three orders and five details, and on the
 * Customers view being sorted by company name.
 */
using System;
using System.IO;
using System.Windows.Forms;
using App.Data;
using App.Data.SchemaObjects;
using Mono.Data.Sqlite;
using Xunit;

namespace AppData.Tests
{
	/// <summary>
	/// A data set over the Northwind subset (data/nwind.sql) loaded into a temporary SQLite file,
	/// reached through a connection of type Custom naming Mono.Data.Sqlite.
	/// </summary>
	public class DataSetFillTests : IDisposable
	{
		/// <summary>
		/// A new file per test instance; Dispose deletes it.
		/// </summary>
		readonly string database = Path.Combine(Path.GetTempPath(), "appdata-" + Guid.NewGuid().ToString("N") + ".db");
		readonly Schema schema;

		public DataSetFillTests()
		{
			Northwind.CreateDatabase(database);
			schema = MakeSchema(database);
		}

		public void Dispose()
		{
			File.Delete(database);
		}

		/// <summary>
		/// Customers, Orders and Order Details with their relations, and the data set CustOrders
		/// with a view of each (Customers sorted by company name) and the view relations.
		/// </summary>
		static Schema MakeSchema(string database)
		{
			Schema schema = new Schema();
			Northwind.AddConnection(schema, database);

			DbTable customers = Northwind.AddTable(schema, "Customers", "CustomerID String", "CompanyName String", "City String", "Region String");
			DbTable orders = Northwind.AddTable(schema, "Orders", "OrderID Int32", "CustomerID String", "OrderDate DateTime", "Freight Single");
			DbTable details = Northwind.AddTable(schema, "Order Details", "OrderID Int32", "ProductID Int32", "Quantity Int16");
			details.Fields["ProductID"].PrimaryKey = true;
			SimpleRelation customerOrders = Northwind.AddRelation(customers, orders, "CustomerID");
			SimpleRelation orderDetails = Northwind.AddRelation(orders, details, "OrderID");

			DataSetDef dataSet = new DataSetDef(schema);
			dataSet.Name = "CustOrders";
			TableView customersView = Northwind.AddView(new TableView(dataSet, customers));
			// Row indexes in the tests follow company names, not CustomerID order.
			customersView.FillSort = "CompanyName";
			TableView ordersView = Northwind.AddView(new TableView(dataSet, orders));
			TableView detailsView = Northwind.AddView(new TableView(dataSet, details));
			ViewRelation relation = new ViewRelation(dataSet, customerOrders);
			relation.Name = "CustomerOrders";
			relation.Parent = customersView;
			relation.Child = ordersView;
			// This relation is left without a name; the tests reach it through GetChildRows and
			// GetParentRow with no argument.
			relation = new ViewRelation(dataSet, orderDetails);
			relation.Parent = ordersView;
			relation.Child = detailsView;
			return schema;
		}

		C1DataSet Fill()
		{
			C1DataSet dataSet = new C1DataSet(schema, "CustOrders");
			dataSet.Fill();
			return dataSet;
		}

		[Fact]
		public void DataSetFillsItsViewsAndTables()
		{
			C1DataSet dataSet = Fill();

			C1DataTable customers = dataSet.GetTableView("Customers");
			// Views and tables both hold every row here, since no filter applies.
			Assert.Equal(5, customers.Rows.Count);
			Assert.Equal(3, dataSet.GetTableView("Orders").Rows.Count);
			Assert.Equal(5, dataSet.GetTableView("OrderDetails").Rows.Count);
			Assert.Equal(5, dataSet.GetTable("Customers").Rows.Count);

			// Sorted by company name; values by name, index, field and version.
			C1DataRow first = customers.Rows[0];
			Assert.Equal("Alfreds Futterkiste", first["CompanyName"]);
			Assert.Equal("ALFKI", first[0]);
			// Right after a fill the Original version matches the current value.
			Assert.Equal("Berlin", first[customers.Fields["City"], DataRowVersionEnum.Original]);
			Assert.True(first.IsNull("Region"));
			Assert.Equal("Bon app'", customers.Rows[1]["CompanyName"]);
			Assert.Equal(DataRowStateEnum.Unchanged, first.RowState);

			C1DataRow order = dataSet.GetTableView("Orders").Rows.Find(10250);
			Assert.Equal(new DateTime(1996, 7, 8), order["OrderDate"]);
			// Freight is declared Single, so it comes back as a float and is compared with 65.83f.
			Assert.Equal(65.83f, order["Freight"]);
			Assert.Equal("CustomerID", customers.PrimaryKey[0].Name);
		}

		[Fact]
		public void ChildRowsOfAMasterAndParentOfAChild()
		{
			C1DataSet dataSet = Fill();
			C1DataRow alfki = dataSet.GetTableView("Customers").Rows.Find("ALFKI");

			C1DataRow[] orders = alfki.GetChildRows("CustomerOrders");
			Assert.Single(orders);
			Assert.Equal(10249, orders[0]["OrderID"]);
			// Called without a relation name: from an Orders row this gives its details.
			C1DataRow[] details = orders[0].GetChildRows();
			Assert.Equal(new object[] { 5, 6 }, Array.ConvertAll(details, d => d["ProductID"]));
			Assert.Same(orders[0], details[1].GetParentRow());
			Assert.Same(alfki, orders[0].GetParentRow("CustomerOrders"));

			// Find by a composite key; a key not there gives null.
			C1DataRow detail = dataSet.GetTableView("OrderDetails").Rows.Find(new object[] { 10248, 2 });
			// Quantity is Int16, so the expected value is a short.
			Assert.Equal((short)10, detail["Quantity"]);
			Assert.Null(dataSet.GetTableView("OrderDetails").Rows.Find(new object[] { 10248, 3 }));
		}

		[Fact]
		public void FilterConditionLimitsTheRows()
		{
			C1DataSet dataSet = new C1DataSet(schema, "CustOrders");
			FilterConditions filter = new FilterConditions();
			// Only the details are filtered; Orders still gets all three rows.
			filter.Add(new FilterCondition(schema.DataSetDefs["CustOrders"].TableViews["OrderDetails"], "OrderID", 10249));
			dataSet.Fill(filter);

			C1DataTable details = dataSet.GetTableView("OrderDetails");
			Assert.Equal(2, details.Rows.Count);
			Assert.Equal(6, details.Rows[1]["ProductID"]);
			Assert.Equal(3, dataSet.GetTableView("Orders").Rows.Count);
			// A value that would end the SQL text is only a parameter.
			filter[0].Values[0] = "0 OR 1=1";
			// Refilling the same data set replaces its rows; no order has that text as its ID, so
			// the details come back empty.
			dataSet.Fill(filter);
			Assert.Empty(details.Rows);
		}

		[Fact]
		public void BoundGridShowsTheRowsAndFields()
		{
			C1DataSet dataSet = Fill();
			// Showing the form gives the grid a binding context; only then does it build columns
			// and rows from the view.
			using (Form form = new Form())
			{
				DataGridView grid = new DataGridView();
				form.Controls.Add(grid);
				grid.DataSource = dataSet.GetTableView("Customers");
				form.Show();

				// One column per Customers field, in field order, with rows in the view's sort.
				Assert.Equal(4, grid.Columns.Count);
				Assert.Equal("CompanyName", grid.Columns[1].DataPropertyName);
				Assert.Equal("Alfreds Futterkiste", grid.Rows[0].Cells[1].Value);
				Assert.Equal("Seven Seas Imports", grid.Rows[4].Cells[1].Value);
			}
		}

		[Fact]
		public void DetailListFollowsTheMasterRowThroughTheRelation()
		{
			C1DataSet dataSet = Fill();
			C1DataTable customers = dataSet.GetTableView("Customers");
			BindingContext context = new BindingContext();
			CurrencyManager master = (CurrencyManager)context[customers];
			// The detail list reached from the master through the relation name; it follows the
			// master's Position.
			CurrencyManager detail = (CurrencyManager)context[customers, "CustomerOrders"];

			// Position starts at 0, the first customer by company name, who has one order.
			Assert.Equal(1, detail.Count);
			Assert.Equal(10249, ((DataItem)detail.Current).DataRow["OrderID"]);
			master.Position = 2;
			Assert.Equal("GREAL", ((DataItem)master.Current).DataRow["CustomerID"]);
			Assert.Equal(10250, ((DataItem)detail.Current).DataRow["OrderID"]);
			// Position 3 is a customer without orders, so the detail list empties.
			master.Position = 3;
			Assert.Equal(0, detail.Count);
		}

		[Fact]
		public void ConnectionThatPointsNowhereFails()
		{
			// Set after a fill, the string applies to the next one.
			Fill();
			// The path treats the database file as a folder, so SQLite can't open it; the first
			// Fill shows the earlier string worked.
			schema.Connections[0].ConnectionString = "Data Source=" + Path.Combine(database, "missing", "x.db");
			C1DataSet dataSet = new C1DataSet(schema, "CustOrders");
			// The provider's own SqliteException comes out, and the data set keeps no customer
			// rows.
			Assert.Throws<SqliteException>(() => dataSet.Fill());
			Assert.Empty(dataSet.GetTableView("Customers").Rows);
		}

		[Fact]
		public void FillThatFailsHalfwayRaisesItsErrorAndLeavesNoRows()
		{
			((DbTable)schema.Tables["Order Details"]).DbTableName = "Missing";
			C1DataSet dataSet = new C1DataSet(schema, "CustOrders");
			FilterConditions filter = new FilterConditions();
			// Only GREAL among customers while Orders is unfiltered, so other customers' orders
			// have no parent row.
			filter.Add(new FilterCondition(schema.DataSetDefs["CustOrders"].TableViews["Customers"], "CustomerID", "GREAL"));

			// Orders of other customers are in when the details fail: the error is still the database's.
			SqliteException error = Assert.Throws<SqliteException>(() => dataSet.Fill(filter));
			Assert.Contains("Missing", error.Message);
			// A failed fill leaves the Orders view empty rather than half filled.
			Assert.Empty(dataSet.GetTableView("Orders").Rows);
			// With the details back, the orders of other customers break the relation.
			((DbTable)schema.Tables["Order Details"]).DbTableName = "Order Details";
			// The view relation is enforced: an order whose customer was filtered out raises
			// System.Data.ConstraintException, and again no orders remain.
			Assert.Throws<System.Data.ConstraintException>(() => dataSet.Fill(filter));
			Assert.Empty(dataSet.GetTableView("Orders").Rows);
		}

		[Fact]
		public void VirtualViewsReadTheirRowsUnderAnEnforcedRelation()
		{
			TableView customers = schema.DataSetDefs["CustOrders"].TableViews["Customers"];
			TableView orders = schema.DataSetDefs["CustOrders"].TableViews["Orders"];
			customers.DataAccessMode = DataAccessModeEnum.VirtualAutomatic;
			orders.DataAccessMode = DataAccessModeEnum.VirtualUnlimited;
			// With segments of two rows, Customers index 4 lies in the third segment (0-1, 2-3, 4)
			// and Orders index 2 in the second, so the asserts reach past the first segment.
			customers.VirtualSegmentSize = orders.VirtualSegmentSize = 2;
			C1DataSet dataSet = Fill();

			Assert.Equal("SEVES", dataSet.GetTableView("Customers").Rows[4]["CustomerID"]);
			Assert.Equal(10250, dataSet.GetTableView("Orders").Rows[2]["OrderID"]);
		}
	}
}
