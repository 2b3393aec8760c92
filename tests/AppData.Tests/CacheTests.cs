/*
 * Each test gets a fresh temporary folder holding its own SQLite copy of the data, built in the
 * constructor and deleted in Dispose. The cache tests fill once, delete the database file, and
 * fill again, so the second fill can succeed only from a cache. The virtual-mode tests check that
 * reading rows past the first page brings in later ones in the view's sort order.
 */
using System;
using System.Collections.Generic;
using System.IO;
using App.Data;
using App.Data.SchemaObjects;
using Xunit;

namespace AppData.Tests
{
	/// <summary>
	/// Virtual access modes and the data caches, over the Northwind subset (data/nwind.sql) in a
	/// temporary SQLite file: a data set definition "Customers" with a view of the Customers
	/// table, sorted by company name.
	/// </summary>
	public class CacheTests : IDisposable
	{
		/// <summary>
		/// A new GUID per instance keeps each test's database and cache files apart, since xUnit
		/// builds a new instance for every test.
		/// </summary>
		readonly string folder = Path.Combine(Path.GetTempPath(), "appdata-cache-" + Guid.NewGuid().ToString("N"));
		readonly string database;
		readonly Schema schema = new Schema();
		readonly TableView view;

		/// <summary>
		/// CustomerIDs in CompanyName order, the view's default FillSort; the tests compare row
		/// order against this list.
		/// </summary>
		static readonly string[] CompanyOrder = { "ALFKI", "BONAP", "GREAL", "LONEP", "SEVES" };

		public CacheTests()
		{
			Directory.CreateDirectory(folder);
			database = Path.Combine(folder, "nwind.db");
			Northwind.CreateDatabase(database);
			Northwind.AddConnection(schema, database);
			DbTable customers = Northwind.AddTable(schema, "Customers", "CustomerID String", "CompanyName String", "City String");
			DataSetDef dataSet = new DataSetDef(schema);
			dataSet.Name = "Customers";
			view = Northwind.AddView(new TableView(dataSet, customers));
			view.FillSort = "CompanyName";
		}

		public void Dispose()
		{
			// A recursive delete also removes any cache files the tests store in the folder.
			Directory.Delete(folder, true);
		}

		/// <summary>
		/// Returns the CustomerID at each given position, keeping the order of the positions and
		/// any repeats, so a test can check out-of-order reads.
		/// </summary>
		static List<object> Read(C1DataTable table, params int[] positions)
		{
			List<object> ids = new List<object>();
			foreach (int position in positions)
				ids.Add(table.Rows[position]["CustomerID"]);
			return ids;
		}

		[Fact]
		public void VirtualViewReadsEveryRowInOrderAndScrollsBack()
		{
			view.DataAccessMode = DataAccessModeEnum.VirtualAutomatic;
			// With two-row segments and one segment kept, the fill returns only the first two
			// rows, as the next assert checks.
			view.VirtualSegmentSize = 2;
			view.VirtualSegmentCount = 1;
			C1DataSet dataSet = new C1DataSet(schema, "Customers");
			dataSet.Fill();
			C1DataTable customers = dataSet.GetTableView("Customers");

			// The fill brings one page; reading on brings the next ones.
			Assert.Equal(2, customers.Rows.Count);
			List<object> ids = new List<object>();
			// The condition reads Rows.Count on every pass: it starts at 2, yet the loop collects
			// all five IDs, so the count must grow as rows are read.
			for (int i = 0; i < customers.Rows.Count; i++)
				ids.Add(customers.Rows[i]["CustomerID"]);
			Assert.Equal(CompanyOrder, ids);

			// Back to the start and on again; each row reads its own table row.
			Assert.Equal(new object[] { "ALFKI", "BONAP", "SEVES", "GREAL" }, Read(customers, 0, 1, 4, 2));
			// Position 1 is BONAP, read again after jumping to position 4 and back.
			Assert.Equal("Marseille", customers.Rows[1]["City"]);
			Assert.Equal(4, customers.Rows.IndexOf(customers.Rows[4]));
		}

		[Fact]
		public void SecondFillComesFromTheCacheWithAChangeMadeMeanwhile()
		{
			CacheProperties cache = schema.DataSetDefs["Customers"].CacheProperties;
			cache.CacheMode = CacheModeEnum.Always;
			// Both caches go into the temporary folder, so Dispose removes them and the file count
			// below sees only this test's files.
			cache.CacheStoragePath = cache.ChangesCacheStoragePath = folder;
			view.DataAccessMode = DataAccessModeEnum.Normal;
			C1DataSet first = new C1DataSet(schema, "Customers");
			first.Fill();
			C1DataRow bonap = first.GetTable("Customers").Rows.Find("BONAP");
			bonap["City"] = "Lyon";
			// The edit is made and accepted in the first data set only; seeing Lyon after the
			// second fill shows that fill came from the cache, not from the database.
			bonap.AcceptChanges();

			// No query can reach the database now.
			File.Delete(database);
			C1DataSet second = new C1DataSet(schema, "Customers");
			second.Fill();
			C1DataTable customers = second.GetTableView("Customers");
			Assert.Equal(CompanyOrder, Read(customers, 0, 1, 2, 3, 4));
			Assert.Equal("Lyon", customers.Rows[1]["City"]);
			Assert.Equal("Berlin", customers.Rows[0]["City"]);
			Assert.False(File.Exists(database));
			// Exactly one data cache file was written for the data set.
			Assert.Single(Directory.GetFiles(folder, "DataCache_*.data"));
		}

		[Fact]
		public void UnlimitedViewPagesInDescendingOrderWithinItsFilter()
		{
			view.DataAccessMode = DataAccessModeEnum.VirtualUnlimited;
			view.VirtualSegmentSize = 2;
			// Descending order plus the Berlin filter, which drops ALFKI, leaves four rows: SEVES,
			// LONEP, GREAL, BONAP.
			view.FillSort = "CompanyName DESC";
			FilterConditions filter = new FilterConditions();
			FilterCondition notBerlin = new FilterCondition(view, "City <> 'Berlin'");
			notBerlin.CriteriaApplyDirectly = true;
			filter.Add(notBerlin);
			C1DataSet dataSet = new C1DataSet(schema, "Customers");
			dataSet.Fill(filter);
			C1DataTable customers = dataSet.GetTableView("Customers");

			List<object> ids = new List<object>();
			// Enumerating with foreach reads through every two-row segment, not just the first.
			foreach (C1DataRow row in customers.Rows)
				ids.Add(row["CustomerID"]);
			Assert.Equal(new object[] { "SEVES", "LONEP", "GREAL", "BONAP" }, ids);
			Assert.Equal("Eugene", customers.Rows[2]["City"]);
		}

		[Fact]
		public void MemoryCacheKeepsEachFilterApartUpToMaxCount()
		{
			CacheProperties cache = schema.DataSetDefs["Customers"].CacheProperties;
			cache.CacheMode = CacheModeEnum.Always;
			cache.CacheStorage = cache.ChangesCacheStorage = CacheStorageEnum.Memory;
			cache.CacheStoragePath = cache.ChangesCacheStoragePath = folder;
			// With room for one entry, filling with London evicts Berlin's entry.
			cache.MaxCount = 1;
			view.DataAccessMode = DataAccessModeEnum.Normal;
			FilterConditions berlin = new FilterConditions();
			berlin.Add(new FilterCondition(view, "City", "Berlin"));
			FilterConditions london = new FilterConditions();
			london.Add(new FilterCondition(view, "City", "London"));
			C1DataSet dataSet = new C1DataSet(schema, "Customers");
			dataSet.Fill(berlin);
			dataSet.Fill(london);

			File.Delete(database);
			// London's entry is still in memory, so this fill works without the database file.
			dataSet.Fill(london);
			Assert.Equal("SEVES", dataSet.GetTableView("Customers").Rows[0]["CustomerID"]);
			Assert.Equal(1, dataSet.GetTableView("Customers").Rows.Count);
			// Only one entry is kept: Berlin's went when London's came, so its fill needs the database.
			Assert.ThrowsAny<Exception>(() => dataSet.Fill(berlin));
			// Memory storage writes no cache files into the folder, even though a storage path is
			// set.
			Assert.Empty(Directory.GetFiles(folder, "Data*_*"));
		}

		[Fact]
		public void MemoryResidentViewFillsOnlyWhenReadOnly()
		{
			view.MemoryResident = true;
			// A memory-resident view over a table that is not read-only is refused; once the table
			// is marked ReadOnly, the same fill returns all five rows.
			Assert.Throws<SchemaException>(() => new C1DataSet(schema, "Customers").Fill());
			schema.Tables["Customers"].ReadOnly = true;
			C1DataSet dataSet = new C1DataSet(schema, "Customers");
			dataSet.Fill();
			Assert.Equal(5, dataSet.GetTableView("Customers").Rows.Count);
		}

		[Fact]
		public void CompositeViewFillsFromTheCache()
		{
			DbTable customers = (DbTable)schema.Tables["Customers"];
			// Builds an Orders table over the same connection, with OrderID as its Int32 primary
			// key and CustomerID as a string.
			DbTable orders = new DbTable(schema);
			orders.Name = orders.DbTableName = "Orders";
			orders.Connection = schema.Connections[0];
			foreach (string name in new[] { "OrderID", "CustomerID" })
			{
				DbTableField field = new DbTableField(orders);
				field.Name = field.DbFieldName = name;
				field.DataType = name == "OrderID" ? "Int32" : "String";
				field.PrimaryKey = name == "OrderID";
			}
			SimpleRelation customerOrders = new SimpleRelation(customers, orders);
			customerOrders.Name = "CustomerOrders";
			JoinCondition join = new JoinCondition(customerOrders.Joins);
			join.ParentField = customers.Fields["CustomerID"];
			join.ChildField = orders.Fields["CustomerID"];

			// One row per order, its customer looked up.
			CompositeTable composite = new CompositeTable(schema);
			composite.Name = "OrdersCustomers";
			TableView[] parts = { new CompositeDefView(composite.CompositeTableDef, orders), new CompositeDefView(composite.CompositeTableDef, customers) };
			foreach (TableView part in parts)
			{
				part.Name = part.Table.Name;
				foreach (TableField tableField in part.Table.Fields)
				{
					TableViewField partField = new TableViewField(part);
					partField.Name = tableField.Name;
					partField.TableField = tableField;
					// The customers part keeps its CustomerID view field but adds no composite
					// field for it, so the composite has only the one CustomerID column that comes
					// from orders.
					if (part.Table == customers && tableField.Name == "CustomerID")
						continue;
					CompositeTableField field = new CompositeTableField(composite);
					field.Name = partField.Name;
					field.DataType = tableField.DataType;
					field.TableViewField = partField;
				}
			}
			// Orders is the parent part and customers the child, giving one composite row per
			// order with its customer's fields.
			CompositeDefRelation lookup = new CompositeDefRelation(composite.CompositeTableDef, customerOrders);
			lookup.Parent = parts[0];
			lookup.Child = parts[1];

			DataSetDef dataSetDef = new DataSetDef(schema);
			dataSetDef.Name = "Orders";
			dataSetDef.CacheProperties.CacheMode = CacheModeEnum.Always;
			dataSetDef.CacheProperties.CacheStoragePath = dataSetDef.CacheProperties.ChangesCacheStoragePath = folder;
			TableView compositeView = new TableView(dataSetDef, composite);
			compositeView.Name = "OrdersCustomers";
			compositeView.FillSort = "OrderID";
			compositeView.DataAccessMode = DataAccessModeEnum.Normal;
			foreach (TableField field in composite.Fields)
			{
				TableViewField viewField = new TableViewField(compositeView);
				viewField.Name = field.Name;
				viewField.TableField = field;
			}
			// This first fill, with the database present, stores the composite rows in the cache.
			new C1DataSet(schema, "Orders").Fill();

			File.Delete(database);
			C1DataSet dataSet = new C1DataSet(schema, "Orders");
			dataSet.Fill();
			C1DataTable rows = dataSet.GetTableView("OrdersCustomers");
			// Three orders, sorted by OrderID; the second belongs to ALFKI, and the third's
			// customer is in Eugene.
			Assert.Equal(3, rows.Rows.Count);
			Assert.Equal(10249, rows.Rows[1]["OrderID"]);
			Assert.Equal("Alfreds Futterkiste", rows.Rows[1]["CompanyName"]);
			Assert.Equal("Eugene", rows.Rows[2]["City"]);
		}
	}
}
