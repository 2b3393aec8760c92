using System;
using System.IO;
using System.Windows.Forms;
using App.Data.Designer.Gui;
using App.Data.SchemaObjects;
using Mono.Data.Sqlite;

namespace SchemaDesignerExample
{
	/// <summary>
	/// Loads Northwind.xml (a schema with a connection to the Northwind subset and a data set
	/// of Customers and Orders), points its connection at a temporary SQLite file made from
	/// data/nwind.sql, and shows the schema designer's main window.
	/// </summary>
	static class Program
	{
		[STAThread]
		static void Main()
		{
			string folder = AppDomain.CurrentDomain.BaseDirectory;
			string script = Path.Combine(folder, "../../../../../data/nwind.sql");
			string database = Path.Combine(Path.GetTempPath(), "SchemaDesigner-nwind.db");
			File.Delete(database);
			using (SqliteConnection connection = new SqliteConnection("Data Source=" + database))
			{
				connection.Open();
				SqliteCommand command = connection.CreateCommand();
				command.CommandText = File.ReadAllText(script);
				command.ExecuteNonQuery();
			}

			Schema schema;
			using (Stream stream = File.OpenRead(Path.Combine(folder, "Northwind.xml")))
				schema = Schema.Load(stream);
			schema.Connections["Northwind"].ConnectionString = "Data Source=" + database;
			schema.Modified = false;
			Application.Run(new MainForm(schema));
		}
	}
}
