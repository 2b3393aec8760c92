/*
 * For each test, builds a SQLite database in a temporary folder, stores schema XML over it in a
 * .resources file, and links a schema component, a Customers table logic and a Shop data set logic
 * in designer order. Tests then attach handlers, fill a data set through Fill, edit rows and check
 * which events fired and what the rows keep. xUnit makes a new instance per test, so each test
 * gets its own folder and components, and Dispose deletes the folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Resources;
using App.Data;
using App.Data.SchemaObjects;
using Xunit;

namespace AppData.Tests
{
	/// <summary>
	/// Business logic components joined as a program's component joins them: a C1SchemaDef reads
	/// its schema from the program's resources, C1TableLogic and C1DataSetLogic name it as their
	/// SchemaComponent, and a data set filled from the Northwind subset (data/nwind.sql) raises
	/// their events.
	/// </summary>
	public class LogicTests : IDisposable
	{
		/// <summary>
		/// A fresh GUID per instance gives each test its own folder, so no two tests share a
		/// database file.
		/// </summary>
		readonly string folder = Path.Combine(Path.GetTempPath(), "appdata-logic-" + Guid.NewGuid().ToString("N"));
		readonly C1SchemaDef schemaDef = new C1SchemaDef();
		readonly C1TableLogic customers = new C1TableLogic();
		readonly C1DataSetLogic shop = new C1DataSetLogic();

		public LogicTests()
		{
			Directory.CreateDirectory(folder);
			string database = Path.Combine(folder, "nwind.db");
			Northwind.CreateDatabase(database);
			// The resource name joins SchemaDef1, the name later passed to GetSchemaFromResources,
			// with the property name SerializedSchemaXML.
			using (ResourceWriter writer = new ResourceWriter(Path.Combine(folder, "Shop.resources")))
				writer.AddResource("SchemaDef1.SerializedSchemaXML", MakeSchemaXml(database));

			// The order of a designer's InitializeComponent.
			ResourceManager resources = ResourceManager.CreateFileBasedResourceManager("Shop", folder, null);
			((System.ComponentModel.ISupportInitialize)schemaDef).BeginInit();
			// The links from the logic components to schemaDef are set after its schema XML and
			// before EndInit.
			schemaDef.SerializedSchemaXML = schemaDef.GetSchemaFromResources(resources, "SchemaDef1", this);
			customers.SchemaComponent = schemaDef;
			customers.Table = "Customers";
			shop.DataSetDef = "Shop";
			shop.SchemaComponent = schemaDef;
			((System.ComponentModel.ISupportInitialize)schemaDef).EndInit();
			resources.ReleaseAllResources();
		}

		public void Dispose()
		{
			// The recursive delete also removes the SQLite file and the resources file.
			Directory.Delete(folder, true);
		}

		/// <summary>A schema with tables Customers and Products over the database, and a data set Shop with a view of each.</summary>
		static string MakeSchemaXml(string database)
		{
			Schema schema = new Schema();
			Northwind.AddConnection(schema, database);
			Northwind.AddTable(schema, "Customers", "CustomerID String", "CompanyName String", "City String");
			Northwind.AddTable(schema, "Products", "ProductID Int32", "ProductName String", "UnitsInStock Int16");
			DataSetDef dataSet = new DataSetDef(schema);
			dataSet.Name = "Shop";
			// Northwind.AddView names each view after its table and gives it one field per table
			// field, so Shop gets views Customers and Products.
			foreach (Table table in schema.Tables)
				Northwind.AddView(new TableView(dataSet, table));
			MemoryStream stream = new MemoryStream();
			schema.Save(stream);
			return System.Text.Encoding.UTF8.GetString(stream.ToArray());
		}

		C1DataSet Fill()
		{
			C1DataSet dataSet = new C1DataSet(schemaDef.Schema, "Shop");
			// Without SchemaDefComp the logic components raise no events for this data set, as the
			// second data set in AfterFieldChangeSeesTheOldAndNewValues shows.
			dataSet.SchemaDefComp = schemaDef;
			dataSet.Fill();
			return dataSet;
		}

		[Fact]
		public void SchemaDefLoadsItsSchemaFromTheResources()
		{
			Assert.NotNull(schemaDef.Schema.Tables["Customers"]);
			Assert.NotNull(schemaDef.Schema.Tables["Products"]);
			Assert.Equal(2, schemaDef.Schema.DataSetDefs["Shop"].TableViews.Count);
			Assert.Equal("Alfreds Futterkiste", Fill().GetTableView("Customers").Rows[0]["CompanyName"]);
		}

		[Fact]
		public void BeforeFieldChangeChangesTheValueTheRowKeeps()
		{
			customers.BeforeFieldChange += delegate(object sender, FieldChangeEventArgs e)
			{
				if (e.Field.Name == "CompanyName")
					e.NewValue = ((string)e.NewValue).ToUpper();
			};
			C1DataSet dataSet = Fill();
			C1DataRow row = dataSet.GetTableView("Customers").Rows[1];

			row.BeginEdit();
			row["CompanyName"] = "Bon appetit";
			row.EndEdit();

			Assert.Equal("BON APPETIT", row["CompanyName"]);
			// After EndEdit, the view row and the table row found by key hold the same value.
			Assert.Equal("BON APPETIT", dataSet.GetTable("Customers").Rows.Find("BONAP")["CompanyName"]);
		}

		[Fact]
		public void ExceptionInBeforeFieldChangeRejectsTheChange()
		{
			customers.BeforeFieldChange += delegate(object sender, FieldChangeEventArgs e)
			{
				if (e.Field.Name == "City" && (string)e.NewValue == "")
					throw new ApplicationException("City must not be empty");
			};
			C1DataRow row = Fill().GetTableView("Customers").Rows[0];

			// The handler's exception reaches the caller of the indexer. The field keeps its old
			// value, and later assignments still work.
			ApplicationException error = Assert.Throws<ApplicationException>(delegate { row["City"] = ""; });

			Assert.Equal("City must not be empty", error.Message);
			Assert.Equal("Berlin", row["City"]);
			row["City"] = "Hamburg";
			Assert.Equal("Hamburg", row["City"]);
		}

		[Fact]
		public void AfterFieldChangeSeesTheOldAndNewValues()
		{
			List<string> changes = new List<string>();
			customers.AfterFieldChange += delegate(object sender, FieldChangeEventArgs e)
			{
				Assert.Same(customers, sender);
				// By the time AfterFieldChange runs, the row already holds the new value, so the
				// row part of each entry matches NewValue.
				changes.Add(e.Field.Name + ": " + e.OldValue + " -> " + e.NewValue + ", row " + e.Row[e.Field.Name]);
			};
			C1DataSet dataSet = Fill();

			dataSet.GetTableView("Customers").Rows[2]["City"] = "Salem";
			// Products has no table logic attached, so this change adds no entry.
			dataSet.GetTableView("Products").Rows[0]["ProductName"] = "Tea";
			// A data set not given the schema component raises none of its logic's events.
			C1DataSet other = new C1DataSet(schemaDef.Schema, "Shop");
			other.Fill();
			other.GetTableView("Customers").Rows[2]["City"] = "Portland";

			Assert.Equal(new string[] { "City: Eugene -> Salem, row Salem" }, changes);
		}

		[Fact]
		public void AfterEndAddNewFiresOnceForANewRowOfTheView()
		{
			List<C1DataRow> added = new List<C1DataRow>();
			C1DataTable addedTo = null;
			shop.AfterEndAddNew += delegate(object sender, RowChangeEventArgs e)
			{
				added.Add(e.Row);
				addedTo = e.DataTable;
			};
			C1DataTable view = Fill().GetTableView("Products");

			// AddNew returns a row that is still being added. Setting a field other than the key
			// does not end the add, so no event has fired yet.
			C1DataRow row = view.AddNew();
			row["ProductName"] = "Mustard";
			Assert.Empty(added);
			// The view ends the add on its own once the key is set (AutoEndAddNew); EndEdit adds no second notice.
			row["ProductID"] = 77;
			Assert.Equal(new C1DataRow[] { row }, added);
			row.EndEdit();

			Assert.Equal(new C1DataRow[] { row }, added);
			Assert.Same(view, addedTo);
			// The added row counts among the view's rows, giving 7.
			Assert.Equal(7, view.Rows.Count);
		}
	}
}
