/*
 * Exercises the express layer against a fresh SQLite file for each test, loaded from the SQL
 * script. The C1ExpressConnection reaches that file through a custom provider named by assembly
 * and type. AddTable binds express tables to the database tables, and the tests read rows through
 * each table's DataTable, hook the connection's events, rename and rebind fields, build a
 * composite table from two definition views joined by a schema relation, and save the schema to
 * XML and load it back. ReadCity opens its own SQLite connection, so its checks see the file
 * rather than the cached rows.
 */
using System;
using System.IO;
using App.Data;
using App.Data.SchemaObjects;
using C1.Data.Express;
using C1.Data.Express.Designers;
using Mono.Data.Sqlite;
using Xunit;

namespace C1DataExpress.Tests
{
	/// <summary>
	/// An express connection on the Northwind subset (data/nwind.sql) loaded into a temporary
	/// SQLite file, reached through the provider Mono.Data.Sqlite.
	/// </summary>
	public class ExpressTests : IDisposable
	{
		/// <summary>
		/// A new file name for each instance keeps each test's database apart; Dispose deletes it.
		/// </summary>
		readonly string database = Path.Combine(Path.GetTempPath(), "express-" + Guid.NewGuid().ToString("N") + ".db");
		readonly C1ExpressConnection connection = new C1ExpressConnection();

		public ExpressTests()
		{
			// The script is found five directory levels above the test's base directory.
			string script = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "data", "nwind.sql");
			using (SqliteConnection sqlite = new SqliteConnection("Data Source=" + database))
			{
				sqlite.Open();
				SqliteCommand command = sqlite.CreateCommand();
				command.CommandText = File.ReadAllText(script);
				command.ExecuteNonQuery();
			}
			// A custom connection type names its provider by assembly name and connection type
			// name, here the Mono.Data.Sqlite connection class.
			connection.ConnectionType = ConnectionType.Custom;
			connection.CustomProviderInfo.AssemblyName = typeof(SqliteConnection).Assembly.FullName;
			connection.CustomProviderInfo.ConnectionTypeName = typeof(SqliteConnection).FullName;
			connection.ConnectionString = "Data Source=" + database;
		}

		public void Dispose()
		{
			File.Delete(database);
		}

		/// <summary>A table of the connection over the database table, with the database table's fields.</summary>
		C1ExpressTable AddTable(string name, string dbTableName)
		{
			C1ExpressTable table = new C1ExpressTable(connection);
			table.Name = name;
			table.DbTableName = dbTableName;
			// The fields are read from the database table's columns.
			table.RetrieveFields();
			return table;
		}

		[Fact]
		public void TwoTablesAndARelationFill()
		{
			C1ExpressTable customers = AddTable("Customers", "Customers");
			C1ExpressTable orders = AddTable("Orders", "Orders");
			// The relation is named from the parent and child table names, as the next assertion
			// checks.
			C1ExpressRelation relation = connection.Relations.Add(customers, orders, "CustomerID", "CustomerID");

			Assert.Equal("Customers_Orders", relation.Name);
			Assert.Equal(5, customers.DataTable.Rows.Count);
			Assert.Equal(3, orders.DataTable.Rows.Count);
			C1DataRow alfki = customers.DataTable.Rows.Find("ALFKI");
			Assert.Equal("Alfreds Futterkiste", alfki["CompanyName"]);
			// Child rows are looked up by relation name; ALFKI has the single order 10249.
			C1DataRow[] alfkiOrders = alfki.GetChildRows(relation.Name);
			Assert.Single(alfkiOrders);
			Assert.Equal(10249, alfkiOrders[0]["OrderID"]);

			// A table over an SQL statement.
			C1ExpressTable berlin = new C1ExpressTable(connection);
			// With a select statement instead of a database table name, the fields come from the
			// statement's columns and the table counts as SQL based.
			berlin.SelectCommandText = "SELECT CustomerID, CompanyName FROM Customers WHERE City = 'Berlin'";
			berlin.RetrieveFields();
			Assert.True(C1ExpressDesignTimeHelper.IsSqlBased(berlin));
			Assert.Equal(2, berlin.Fields.Count);
			Assert.Equal("Alfreds Futterkiste", berlin.DataTable.Rows[0]["CompanyName"]);
			Assert.Single(berlin.DataTable.Rows);
		}

		[Fact]
		public void UpdateRaisesTheConnectionsEventsAndReachesTheDatabase()
		{
			C1ExpressTable customers = AddTable("Customers", "Customers");
			System.Collections.Generic.List<string> events = new System.Collections.Generic.List<string>();
			connection.BeforeGenerateSql += (sender, e) => events.Add("BeforeGenerateSql " + e.TableName + " " + (e.Sql == null));
			connection.AfterGenerateSql += (sender, e) => events.Add("AfterGenerateSql " + e.TableName + " " + e.ClauseFrom + " " + e.Sql.StartsWith("SELECT "));
			connection.BeforeUpdate += (sender, e) => events.Add("BeforeUpdate " + e.Status);
			connection.BeforeUpdateRow += (sender, e) => events.Add("BeforeUpdateRow " + e.Row["CustomerID"] + " " + (e.UpdateCommand != null));
			connection.AfterUpdateRow += (sender, e) => events.Add("AfterUpdateRow " + e.Row["CustomerID"] + " " + e.Status + " " + (e.Errors == null));
			connection.AfterUpdate += (sender, e) => events.Add("AfterUpdate " + e.Status + " " + (e.Errors == null));

			// Finding the row fills the table, which is why the two generate-SQL events precede
			// the update events below.
			C1DataRow alfki = customers.DataTable.Rows.Find("ALFKI");
			alfki["City"] = "Hamburg";
			connection.DataSet.Update();

			// Sql is null before generation and a SELECT after it; the modified row gets an update
			// command, and Errors stays null on success.
			Assert.Equal(new[] {
				"BeforeGenerateSql Customers True", "AfterGenerateSql Customers Customers True",
				"BeforeUpdate Continue", "BeforeUpdateRow ALFKI True", "AfterUpdateRow ALFKI Continue True", "AfterUpdate Continue True" }, events);
			Assert.Equal("Hamburg", ReadCity("ALFKI"));
		}

		[Fact]
		public void EventHandlersAnswersReachTheDataLayer()
		{
			C1ExpressTable customers = AddTable("Customers", "Customers");
			// The handler's SQL replaces the generated select, so only the German customers load:
			// one row.
			connection.BeforeGenerateSql += (sender, e) => e.Sql = "SELECT * FROM Customers WHERE Country = 'Germany'";
			// Every row is skipped, so Update writes nothing and the file still holds Berlin.
			connection.BeforeUpdateRow += (sender, e) => e.Status = RowEventStatusEnum.SkipCurrentRow;
			Assert.Single(customers.DataTable.Rows);

			customers.DataTable.Rows.Find("ALFKI")["City"] = "Hamburg";
			connection.DataSet.Update();
			Assert.Equal("Berlin", ReadCity("ALFKI"));
		}

		/// <summary>The City of the customer as the database file holds it.</summary>
		string ReadCity(string customerId)
		{
			using (SqliteConnection sqlite = new SqliteConnection("Data Source=" + database))
			{
				sqlite.Open();
				SqliteCommand command = sqlite.CreateCommand();
				command.CommandText = "SELECT City FROM Customers WHERE CustomerID = ?";
				command.Parameters.Add(new SqliteParameter { Value = customerId });
				return (string)command.ExecuteScalar();
			}
		}

		[Fact]
		public void FieldNameMustBeNonEmptyAndUnique()
		{
			C1ExpressTable customers = AddTable("Customers", "Customers");
			C1ExpressField city = customers.Fields["City"];

			// A blank name counts as empty and is refused with a plain Exception.
			Exception empty = Assert.Throws<Exception>(() => city.Name = " ");
			Assert.Equal("Please specify non-empty field name", empty.Message);
			// Uniqueness ignores case: companyname clashes with CompanyName, and customers clashes
			// with the Customers table.
			Exception taken = Assert.Throws<Exception>(() => city.Name = "companyname");
			Assert.Equal("Field name is not unique", taken.Message);
			// A refused rename leaves the old name in place.
			Assert.Equal("City", city.Name);
			C1ExpressTable orders = AddTable("Orders", "Orders");
			Assert.Equal("Table name is not unique", Assert.Throws<Exception>(() => orders.Name = "customers").Message);

			// A renamed field renames the column of the table's rows.
			city.Name = "Town";
			Assert.Equal("Berlin", customers.DataTable.Rows.Find("ALFKI")["Town"]);
		}

		[Fact]
		public void DbFieldNameBindsAFieldToATableField()
		{
			C1ExpressTable customers = AddTable("Customers", "Customers");
			C1ExpressField country = new C1ExpressField(customers);
			Assert.Equal("", country.DbTableName);
			country.Name = "Land";
			// Binding the column fills DbTableName from the field's table, and the rows get that
			// column under the field's name Land.
			country.DbFieldName = "Country";
			Assert.Equal("Customers", country.DbTableName);
			Assert.Equal("Germany", customers.DataTable.Rows.Find("ALFKI")["Land"]);

			// A valid name the table lacks leaves the field unbound; an invalid one is refused.
			country.DbFieldName = "Nation";
			// A null Connection marks the field as unbound.
			Assert.Null(country.Connection);
			Assert.Throws<Exception>(() => country.DbFieldName = "two words");
			// The refused name leaves the last accepted DbFieldName in place.
			Assert.Equal("Nation", country.DbFieldName);
		}

		[Fact]
		public void DbFieldNameBindsAFieldOfACompositeTable()
		{
			C1ExpressTable customerTable = AddTable("Customers", "Customers");
			C1ExpressTable orderTable = AddTable("Orders", "Orders");
			C1ExpressRelation relation = connection.Relations.Add(customerTable, orderTable, "CustomerID", "CustomerID");
			Schema schema = C1ExpressDesignTimeHelper.Schema(connection);
			CompositeTable composite = new CompositeTable(schema);
			composite.Name = "CustOrders";
			TableView orders = CompositeView(composite, "Orders");
			TableView customers = CompositeView(composite, "Customers");
			// The join runs from the Orders view to the Customers view along the schema relation,
			// so each order looks up its customer.
			CompositeDefRelation join = new CompositeDefRelation(composite.CompositeTableDef, schema.Relations[relation.Name]);
			join.Parent = orders;
			join.Child = customers;
			C1ExpressTable custOrders = new C1ExpressTable(connection);
			C1ExpressDesignTimeHelper.SetCompositeTable(custOrders, composite);
			Assert.True(C1ExpressDesignTimeHelper.IsComposite(custOrders));

			C1ExpressField company = new C1ExpressField(custOrders);
			// A composite field is addressed by view name in DbTableName and column in
			// DbFieldName, and each new column adds one composite field.
			company.DbTableName = "Customers";
			company.DbFieldName = "CompanyName";
			company.Name = "Company";
			C1ExpressField orderId = new C1ExpressField(custOrders);
			orderId.DbTableName = "Orders";
			orderId.DbFieldName = "OrderID";
			orderId.Name = "OrderID";
			Assert.Equal(2, composite.Fields.Count);
			Assert.Same(customers.Fields["CompanyName"], ((CompositeTableField)composite.Fields[0]).TableViewField);
			// A second field on the same column shares its composite field.
			C1ExpressField again = new C1ExpressField(custOrders);
			again.DbTableName = "Customers";
			again.DbFieldName = "CompanyName";
			Assert.Equal(2, composite.Fields.Count);
			Assert.Equal("Customers", again.DbTableName);
			// A column the table view lacks is refused.
			C1DataTable rows = custOrders.DataTable;
			// There is one row per order, and only 10249 belongs to ALFKI, so only it shows
			// Alfreds Futterkiste as its Company.
			Assert.Equal(3, rows.Rows.Count);
			foreach (C1DataRow row in rows.Rows)
				Assert.Equal((int)row["OrderID"] == 10249, (string)row["Company"] == "Alfreds Futterkiste");
			Assert.Throws<Exception>(() => again.DbFieldName = "Freight");
		}

		/// <summary>A view of the composite table's definition over the table of the connection's view of that name, with all its fields.</summary>
		static TableView CompositeView(CompositeTable composite, string name)
		{
			Schema schema = composite.Schema;
			// The underlying Table comes from the view of that name in the schema's first data set
			// definition.
			CompositeDefView view = new CompositeDefView(composite.CompositeTableDef, schema.DataSetDefs[0].TableViews[name].Table);
			view.Name = name;
			view.RetrieveFields();
			return view;
		}

		[Fact]
		public void SchemaSavesToAStringAndLoadsBack()
		{
			C1ExpressTable customers = AddTable("Customers", "Customers");
			C1ExpressTable orders = AddTable("Orders", "Orders");
			connection.Relations.Add(customers, orders, "CustomerID", "CustomerID");
			customers.Fields["City"].Name = "Town";
			// The saved XML holds the tables, the relation and the renamed field.
			string xml = C1ExpressDesignTimeHelper.SaveExpressSchemaToString(C1ExpressDesignTimeHelper.Schema(connection));

			C1ExpressConnection loaded = new C1ExpressConnection();
			// The new connection takes its tables, relation and connection string from the XML
			// alone.
			C1ExpressDesignTimeHelper.AttachToSchema(loaded, C1ExpressDesignTimeHelper.LoadSchemaFromString(loaded, xml));

			Assert.Equal("Data Source=" + database, loaded.ConnectionString);
			Assert.Equal(2, C1ExpressDesignTimeHelper.ExpressTablesArray(loaded).Count);
			// Tables come back in the order they were added, and the rename survives as field Town
			// over column City.
			C1ExpressTable town = (C1ExpressTable)C1ExpressDesignTimeHelper.ExpressTablesArray(loaded)[0];
			Assert.Equal("Customers", town.Name);
			Assert.Equal("City", town.Fields["Town"].DbFieldName);
			C1ExpressRelation relation = loaded.Relations[0];
			Assert.Equal("Orders", relation.ChildTable.Name);
			// The loaded relation still finds ALFKI's one order through the new connection.
			Assert.Single(town.DataTable.Rows.Find("ALFKI").GetChildRows(relation.Name));
		}
	}
}
