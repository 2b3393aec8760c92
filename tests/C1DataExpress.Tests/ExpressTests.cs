using System;
using System.IO;
using App.Data;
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
		readonly string database = Path.Combine(Path.GetTempPath(), "express-" + Guid.NewGuid().ToString("N") + ".db");
		readonly C1ExpressConnection connection = new C1ExpressConnection();

		public ExpressTests()
		{
			string script = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "data", "nwind.sql");
			using (SqliteConnection sqlite = new SqliteConnection("Data Source=" + database))
			{
				sqlite.Open();
				SqliteCommand command = sqlite.CreateCommand();
				command.CommandText = File.ReadAllText(script);
				command.ExecuteNonQuery();
			}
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
			table.RetrieveFields();
			return table;
		}

		[Fact]
		public void TwoTablesAndARelationFill()
		{
			C1ExpressTable customers = AddTable("Customers", "Customers");
			C1ExpressTable orders = AddTable("Orders", "Orders");
			C1ExpressRelation relation = connection.Relations.Add(customers, orders, "CustomerID", "CustomerID");

			Assert.Equal("Customers_Orders", relation.Name);
			Assert.Equal("CustomerID", relation.ChildFields);
			Assert.Equal(5, customers.DataTable.Rows.Count);
			Assert.Equal(3, orders.DataTable.Rows.Count);
			C1DataRow alfki = customers.DataTable.Rows.Find("ALFKI");
			Assert.Equal("Alfreds Futterkiste", alfki["CompanyName"]);
			C1DataRow[] alfkiOrders = alfki.GetChildRows(relation.Name);
			Assert.Single(alfkiOrders);
			Assert.Equal(10249, alfkiOrders[0]["OrderID"]);
		}
	}
}
