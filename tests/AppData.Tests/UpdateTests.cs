/*
 * Runs each test against its own SQLite file, which the constructor creates and describes with a
 * schema of tables, relations and data set views. Fill loads a C1DataSet from that schema,
 * optionally with a C1SchemaDef whose hooks observe or alter the work. A test changes rows in
 * memory, calls Update, and then reads the file back through Execute on a separate raw connection,
 * so the assertions see what was stored rather than the data set's copy. Row states after Update
 * show which changes were accepted. Settings changed mid-test on the shared schema objects, such
 * as locate mode, refresh mode or server cascade, apply to the next Update of the data set that is
 * already filled.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using App.Data;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;
using Mono.Data.Sqlite;
using Xunit;

namespace AppData.Tests
{
	/// <summary>
	/// Writing a data set's changes back to the Northwind subset (data/nwind.sql) in a temporary
	/// SQLite file, with two tables of its own whose master key the server numbers.
	/// </summary>
	public class UpdateTests : IDisposable
	{
		/// <summary>
		/// A new GUID for each instance gives every test its own database file, because xUnit
		/// builds a new instance per test; Dispose deletes the file.
		/// </summary>
		readonly string database = Path.Combine(Path.GetTempPath(), "appdata-update-" + Guid.NewGuid().ToString("N") + ".db");
		readonly Schema schema = new Schema();
		readonly DbTable customers;
		readonly SimpleRelation customerOrders;

		public UpdateTests()
		{
			// Batches' key is numbered by SQLite on insert while Items has no server numbering, so
			// a new master key is only known after its insert.
			Northwind.CreateDatabase(database,
				"CREATE TABLE Batches (BatchID INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(20));"
				+ "CREATE TABLE Items (ItemID INT NOT NULL PRIMARY KEY, BatchID INT, Label NVARCHAR(20));");
			Connection connection = Northwind.AddConnection(schema, database);
			// Read after an insert to learn the key SQLite assigned; for Batches' INTEGER PRIMARY
			// KEY that is the new row's rowid.
			connection.SqlDialectInfo.IdentityColumnLastValueSelect = "SELECT last_insert_rowid()";
			customers = Northwind.AddTable(schema, "Customers", "CustomerID String", "CompanyName String", "City String");
			Northwind.AddTable(schema, "Products", "ProductID Int32", "ProductName String", "UnitPrice Single");
			DbTable batches = Northwind.AddTable(schema, "Batches", "BatchID Int32", "Name String");
			// ClientAndServer gives new rows a provisional client number, -1 in the test, which
			// Update replaces with the server's number.
			batches.Fields["BatchID"].AutoIncrement = AutoIncrementEnum.ClientAndServer;
			DbTable items = Northwind.AddTable(schema, "Items", "ItemID Int32", "BatchID Int32", "Label String");
			Northwind.AddRelation(batches, items, "BatchID");
			DbTable orders = Northwind.AddTable(schema, "Orders", "OrderID Int32", "CustomerID String", "Freight Single");
			customerOrders = Northwind.AddRelation(customers, orders, "CustomerID");
			DataSetDef dataSet = new DataSetDef(schema);
			dataSet.Name = "Shop";
			// Every table gets a view in the Shop data set, so a Fill of Shop loads all of them.
			foreach (Table table in schema.Tables)
				Northwind.AddView(new TableView(dataSet, table));

			// The data set Composite: one view of orders with their customers looked up.
			CompositeTable composite = Northwind.AddOrdersCustomers(schema, customerOrders);
			DataSetDef compositeSet = new DataSetDef(schema);
			compositeSet.Name = "Composite";
			Northwind.AddView(new TableView(compositeSet, composite));
		}

		public void Dispose()
		{
			File.Delete(database);
		}

		/// <summary>
		/// Opens a fresh connection on each call, so the result reflects only what Update wrote to
		/// the file.
		/// </summary>
		object Execute(string sql)
		{
			using (SqliteConnection connection = new SqliteConnection("Data Source=" + database))
			{
				connection.Open();
				SqliteCommand command = connection.CreateCommand();
				command.CommandText = sql;
				return command.ExecuteScalar();
			}
		}

		C1DataSet Fill(C1SchemaDef schemaDef, string name = "Shop", FilterConditions filter = null)
		{
			C1DataSet dataSet = new C1DataSet(schema, name);
			if (schemaDef != null)
			{
				// The hook component gets the same schema before the data set takes it as its
				// component.
				schemaDef.Schema = schema;
				dataSet.SchemaDefComp = schemaDef;
			}
			dataSet.Fill(filter ?? new FilterConditions());
			return dataSet;
		}

		[Fact]
		public void EditedAddedAndDeletedRowsReachTheDatabase()
		{
			C1DataSet dataSet = Fill(null);
			C1DataTable table = dataSet.GetTable("Customers");
			table.Rows.Find("ALFKI")["City"] = "Bonn";
			// A row added to the view is added to its table.
			C1DataRow added = dataSet.GetTableView("Customers").AddNew();
			added["CustomerID"] = "NEWCO";
			added["CompanyName"] = "New Company";
			added.EndEdit();
			table.Rows.Find("LONEP").Delete();
			// A Single field's old value locates the record (the database holds it as a double).
			dataSet.GetTable("Products").Rows.Find(4)["UnitPrice"] = 20f;

			dataSet.Update();

			Assert.Equal("Bonn", Execute("SELECT City FROM Customers WHERE CustomerID = 'ALFKI'"));
			Assert.Equal("New Company", Execute("SELECT CompanyName FROM Customers WHERE CustomerID = 'NEWCO'"));
			Assert.Equal(0L, Execute("SELECT COUNT(*) FROM Customers WHERE CustomerID = 'LONEP'"));
			Assert.Equal(20f, Execute("SELECT UnitPrice FROM Products WHERE ProductID = 4"));
			Assert.Equal(DataRowStateEnum.Unchanged, table.Rows.Find("ALFKI").RowState);
			Assert.Equal(DataRowStateEnum.Unchanged, added.RowState);
			// Five customers were loaded; adding NEWCO and deleting LONEP leaves 5 + 1 - 1 = 5, so
			// the written deletion also removes the row from the table.
			Assert.Equal(5, table.Rows.Count);
		}

		[Fact]
		public void NewMasterRowsIdentityReachesItsNewDetailRows()
		{
			// One existing row makes the server's next number 2, distinct from the provisional -1.
			Execute("INSERT INTO Batches (Name) VALUES ('first')");
			C1DataSet dataSet = Fill(null);
			C1DataRow batch = dataSet.GetTable("Batches").AddNew();
			batch["Name"] = "second";
			batch.EndEdit();
			Assert.Equal(-1, batch["BatchID"]);
			C1DataRow item = dataSet.GetTable("Items").AddNew();
			item["ItemID"] = 1;
			// The detail row takes the provisional key -1.
			item["BatchID"] = batch["BatchID"];
			item.EndEdit();

			dataSet.Update();

			// Batches.BatchID is declared INTEGER and reads back as a long, while Items.BatchID is
			// declared INT and reads back as an int, hence 2L against 2. The item is stored with
			// 2, so Update writes the batch first and carries its number into the item before
			// writing it.
			Assert.Equal(2L, Execute("SELECT BatchID FROM Batches WHERE Name = 'second'"));
			Assert.Equal(2, Execute("SELECT BatchID FROM Items WHERE ItemID = 1"));
			Assert.Equal(2, batch["BatchID"]);
			Assert.Equal(2, item["BatchID"]);
		}

		[Fact]
		public void WrittenRowsAreReadBackAsTheRefreshModeSays()
		{
			// The trigger sets Label after the insert, a value the client never sent, so only
			// reading back the written row can bring it into the data set.
			Execute("CREATE TRIGGER LabelItem AFTER INSERT ON Items BEGIN UPDATE Items SET Label = 'new' WHERE ItemID = NEW.ItemID; END");
			C1DataTable items = Fill(null).GetTable("Items");
			C1DataRow read = items.AddNew();
			read["ItemID"] = 1;
			read.EndEdit();
			items.DataSet.Update();
			Assert.Equal("new", read["Label"]);

			// With Never the written row is not read back, so its Label stays null in memory
			// although the database now holds 'new'.
			schema.Tables["Items"].UpdateRefreshMode = TableUpdateRefreshModeEnum.Never;
			C1DataRow kept = items.AddNew();
			kept["ItemID"] = 2;
			kept.EndEdit();
			items.DataSet.Update();
			Assert.True(kept.IsNull("Label"));
		}

		[Fact]
		public void ARowChangedInTheDatabaseMeanwhileIsRefusedAsTheLocateModeSays()
		{
			C1DataSet dataSet = Fill(null);
			C1DataTable table = dataSet.GetTable("Customers");
			C1DataRow added = table.AddNew();
			added["CustomerID"] = "NEWCO";
			added["CompanyName"] = "New Company";
			added.EndEdit();
			table.Rows.Find("ALFKI")["City"] = "Bonn";
			// Another writer changes the same record between Fill and Update.
			Execute("UPDATE Customers SET City = 'Hamburg' WHERE CustomerID = 'ALFKI'");

			// Located by key and the changed field's old value: no record is found, nothing is written.
			Assert.Throws<DBConcurrencyException>(() => dataSet.Update());
			Assert.Equal("Hamburg", Execute("SELECT City FROM Customers WHERE CustomerID = 'ALFKI'"));
			Assert.Equal(0L, Execute("SELECT COUNT(*) FROM Customers WHERE CustomerID = 'NEWCO'"));
			Assert.Equal(DataRowStateEnum.Modified, table.Rows.Find("ALFKI").RowState);
			// The failed Update kept neither change: NEWCO is missing from the file, and both rows
			// stay pending so a later Update can try again.
			Assert.Equal(DataRowStateEnum.Added, added.RowState);

			// Located by the key alone, the change is written over the other.
			customers.UpdateLocateMode = TableUpdateLocateModeEnum.PrimaryKey;
			dataSet.Update();
			Assert.Equal("Bonn", Execute("SELECT City FROM Customers WHERE CustomerID = 'ALFKI'"));
			// The retry also writes the NEWCO insert that was still pending from the failed
			// attempt.
			Assert.Equal(1L, Execute("SELECT COUNT(*) FROM Customers WHERE CustomerID = 'NEWCO'"));
		}

		[Fact]
		public void CompositeRowsAreWrittenToTheirTables()
		{
			C1DataSet dataSet = Fill(null, "Composite");
			C1DataTable view = dataSet.GetTableView("OrdersCustomers");
			C1DataRow order = view.Rows.Find(10249);
			order["Freight"] = 12.5f;
			// CompanyName belongs to the looked-up customer, so this edit has to be written to
			// Customers rather than Orders.
			order["CompanyName"] = "Alfreds";
			C1DataRow added = view.AddNew();
			added["OrderID"] = 11000;
			added["CustomerID"] = "BONAP";
			added.EndEdit();

			dataSet.Update();

			Assert.Equal(12.5f, Execute("SELECT Freight FROM Orders WHERE OrderID = 10249"));
			Assert.Equal("Alfreds", Execute("SELECT CompanyName FROM Customers WHERE CustomerID = 'ALFKI'"));
			Assert.Equal("BONAP", Execute("SELECT CustomerID FROM Orders WHERE OrderID = 11000"));
			// The composite insert also appears in the data set's own Orders table, accepted as
			// Unchanged.
			Assert.Equal(DataRowStateEnum.Unchanged, dataSet.GetTable("Orders").Rows.Find(11000).RowState);
		}

		[Fact]
		public void AChangedParentKeyReachesTheChildRecordsOnceAsTheRelationSays()
		{
			// The database passes a changed CustomerID on to the orders itself.
			Execute("CREATE TRIGGER CascadeCustomerID AFTER UPDATE OF CustomerID ON Customers BEGIN "
				+ "UPDATE Orders SET CustomerID = NEW.CustomerID WHERE CustomerID = OLD.CustomerID; END");
			C1DataSet dataSet = Fill(null);
			C1DataRow customer = dataSet.GetTable("Customers").Rows.Find("BONAP");
			customer["CustomerID"] = "BONAQ";
			customer.EndEdit();
			// The data set passes the new key on to the loaded child order at once, before
			// anything is written.
			Assert.Equal("BONAQ", dataSet.GetTable("Orders").Rows.Find(10248)["CustomerID"]);

			// While the relation leaves the cascade to the server, Update writes the customer key
			// and the trigger changes the order.
			dataSet.Update();
			Assert.Equal("BONAQ", Execute("SELECT CustomerID FROM Orders WHERE OrderID = 10248"));

			// Without the server's cascade the order is written with its new key.
			Execute("DROP TRIGGER CascadeCustomerID");
			// Now the client has to write the child order itself; the check for BONAR shows that
			// it did.
			customerOrders.UpdateCascadeServer = false;
			dataSet.GetTable("Customers").Rows.Find("BONAQ")["CustomerID"] = "BONAR";
			dataSet.Update();
			Assert.Equal("BONAR", Execute("SELECT CustomerID FROM Orders WHERE OrderID = 10248"));
			Assert.Equal(1L, Execute("SELECT COUNT(*) FROM Customers WHERE CustomerID = 'BONAR'"));
		}

		[Fact]
		public void TheSelectOfAViewIsMadeAsTheGenerateSqlHooksSay()
		{
			RecordingSchemaDef hooks = new RecordingSchemaDef();
			FilterConditions filter = new FilterConditions();
			filter.Add(new FilterCondition(schema.DataSetDefs["Shop"].TableViews["Orders"], "CustomerID", "ALFKI"));
			C1DataSet dataSet = Fill(hooks, "Shop", filter);
			// The filter becomes a WHERE clause with a placeholder, and its value is passed
			// separately; the ORDER BY clause is empty.
			Assert.Equal(new object[] { "OrderID, CustomerID, Freight | Orders | CustomerID = ? | " }, hooks.Calls.ToArray());
			Assert.Equal(1, dataSet.GetTable("Orders").Rows.Count);

			// SQL of the hook's own, with the filter's value as its parameter.
			hooks.OrdersSql = "SELECT OrderID, CustomerID, Freight FROM Orders WHERE CustomerID = ? OR CustomerID = 'BONAP'";
			// Refilling calls the hook again, and the SQL it returns replaces the generated
			// statement while the filter's value still binds to the placeholder.
			dataSet.Fill(filter);
			// The second row is the one the extra OR clause admits.
			Assert.Equal(2, dataSet.GetTable("Orders").Rows.Count);
		}

		/// <summary>A schema component that records the update hooks called and may stop the update or skip rows.</summary>
		class RecordingSchemaDef : C1SchemaDef
		{
			/// <summary>
			/// Each hook appends one line describing its call, so a test can compare the whole
			/// sequence.
			/// </summary>
			internal ArrayList Calls = new ArrayList();
			/// <summary>
			/// Returned from OnBeforeUpdate; ErrorsOccured stops the update before any row is
			/// handled.
			/// </summary>
			internal DataSetEventStatusEnum BeforeStatus = DataSetEventStatusEnum.Continue;
			/// <summary>
			/// Returned from OnBeforeUpdateRow; SkipCurrentRow leaves the row unwritten and still
			/// pending.
			/// </summary>
			internal RowEventStatusEnum RowStatus = RowEventStatusEnum.Continue;
			/// <summary>
			/// When set, replaces the SQL generated for the Orders view.
			/// </summary>
			internal string OrdersSql;

			protected override DataSetEventStatusEnum OnBeforeUpdate(string diagramName, DiagramSession diagramSession)
			{
				Calls.Add("BeforeUpdate " + diagramName);
				return BeforeStatus;
			}

			protected override DataSetEventStatusEnum OnAfterUpdate(string diagramName, DiagramSession diagramSession,
				DataSetEventStatusEnum status, Exception errors)
			{
				Calls.Add("AfterUpdate " + status);
				return status;
			}

			protected override RowEventStatusEnum OnBeforeUpdateRow(DiagramSession diagramSession, string diagramName, C1DataRow row,
				ref object insertCommand, ref object deleteCommand, ref object updateCommand, ref object selectCommand)
			{
				// The bool shows whether an update command was supplied, which it is for a
				// modified row.
				Calls.Add("BeforeUpdateRow " + row["CustomerID"] + " " + (updateCommand != null));
				return RowStatus;
			}

			protected override RowEventStatusEnum OnAfterUpdateRow(DiagramSession diagramSession, string diagramName, C1DataRow row,
				RowEventStatusEnum status, ref Exception errors, ref SqlResultStatusEnum sqlStatus,
				object insertCommand, object deleteCommand, object updateCommand, object selectCommand)
			{
				Calls.Add("AfterUpdateRow " + row["CustomerID"] + " " + status);
				return status;
			}

			protected override DataSetEventStatusEnum OnAfterGenerateSql(TableView tableView, FilterConditions filter,
				DataSetEventStatusEnum status, ref object command, ref string sql, string clauseFields,
				string clauseFrom, string clauseWhere, string clauseOrderBy)
			{
				// Only the Orders view is recorded, so the generation calls for the other views
				// filled alongside it stay out of the list.
				if (tableView.Name == "Orders")
				{
					Calls.Add(clauseFields + " | " + clauseFrom + " | " + clauseWhere + " | " + clauseOrderBy);
					if (OrdersSql != null)
						sql = OrdersSql;
				}
				return status;
			}
		}

		[Fact]
		public void TheHooksAreCalledInOrderAndAHookThatCancelsStopsTheUpdate()
		{
			RecordingSchemaDef hooks = new RecordingSchemaDef();
			C1DataSet dataSet = Fill(hooks);
			C1DataRow alfki = dataSet.GetTable("Customers").Rows.Find("ALFKI");
			alfki["City"] = "Bonn";
			// Fill already recorded the Orders SQL generation, which this clears.
			hooks.Calls.Clear();

			hooks.BeforeStatus = DataSetEventStatusEnum.ErrorsOccured;
			dataSet.Update();
			// A stopped update reaches neither the row hooks nor OnAfterUpdate, and the file keeps
			// Berlin.
			Assert.Equal(new object[] { "BeforeUpdate Shop" }, hooks.Calls.ToArray());
			Assert.Equal("Berlin", Execute("SELECT City FROM Customers WHERE CustomerID = 'ALFKI'"));

			hooks.Calls.Clear();
			hooks.BeforeStatus = DataSetEventStatusEnum.Continue;
			hooks.RowStatus = RowEventStatusEnum.SkipCurrentRow;
			dataSet.Update();
			// A skipped row gets no OnAfterUpdateRow call, yet the update as a whole still ends
			// with Continue.
			Assert.Equal(new object[] { "BeforeUpdate Shop", "BeforeUpdateRow ALFKI True", "AfterUpdate Continue" }, hooks.Calls.ToArray());
			Assert.Equal("Berlin", Execute("SELECT City FROM Customers WHERE CustomerID = 'ALFKI'"));
			Assert.Equal(DataRowStateEnum.Modified, alfki.RowState);

			hooks.Calls.Clear();
			hooks.RowStatus = RowEventStatusEnum.Continue;
			dataSet.Update();
			// Only with both statuses at Continue does the full sequence run and the change reach
			// the file.
			Assert.Equal(new object[] { "BeforeUpdate Shop", "BeforeUpdateRow ALFKI True", "AfterUpdateRow ALFKI Continue", "AfterUpdate Continue" },
				hooks.Calls.ToArray());
			Assert.Equal("Bonn", Execute("SELECT City FROM Customers WHERE CustomerID = 'ALFKI'"));
		}
	}
}
