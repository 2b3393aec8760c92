using System;
using System.IO;
using App.Data;
using App.Data.SchemaObjects;
using Mono.Data.Sqlite;

namespace AppData.Tests
{
	/// <summary>
	/// The tests' setup: the Northwind subset (data/nwind.sql) in a SQLite file, and schema
	/// objects over it reached through a connection of type Custom naming Mono.Data.Sqlite.
	/// </summary>
	static class Northwind
	{
		/// <summary>Makes the SQLite file from data/nwind.sql followed by the further SQL.</summary>
		public static void CreateDatabase(string database, string moreSql = "")
		{
			string script = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "data", "nwind.sql");
			using (SqliteConnection connection = new SqliteConnection("Data Source=" + database))
			{
				connection.Open();
				SqliteCommand command = connection.CreateCommand();
				command.CommandText = File.ReadAllText(script) + moreSql;
				command.ExecuteNonQuery();
			}
		}

		/// <summary>The schema's connection "Northwind" to the SQLite file.</summary>
		public static Connection AddConnection(Schema schema, string database)
		{
			Connection connection = new Connection(schema);
			connection.Name = "Northwind";
			connection.ConnectionType = ConnectionType.Custom;
			connection.ConnectionString = "Data Source=" + database;
			connection.CustomProviderInfo.AssemblyName = typeof(SqliteConnection).Assembly.FullName;
			connection.CustomProviderInfo.ConnectionTypeName = typeof(SqliteConnection).FullName;
			schema.Connections.Add(connection);
			return connection;
		}

		/// <summary>A table of the first connection over the database table of that name; fields "Name Type", the first the key.</summary>
		public static DbTable AddTable(Schema schema, string name, params string[] fields)
		{
			DbTable table = new DbTable(schema);
			table.Name = name;
			table.DbTableName = name;
			table.Connection = schema.Connections[0];
			foreach (string text in fields)
			{
				string[] parts = text.Split(' ');
				DbTableField field = new DbTableField(table);
				field.Name = parts[0];
				field.DbFieldName = parts[0];
				field.DataType = parts[1];
				field.PrimaryKey = table.Fields.Count == 1;
			}
			return table;
		}

		/// <summary>The relation "Parent_Child" joining the two tables on the field of that name.</summary>
		public static SimpleRelation AddRelation(DbTable parent, DbTable child, string field)
		{
			SimpleRelation relation = new SimpleRelation(parent, child);
			relation.Name = parent.Name + "_" + child.Name;
			JoinCondition join = new JoinCondition(relation.Joins);
			join.ParentField = parent.Fields[field];
			join.ChildField = child.Fields[field];
			return relation;
		}

		/// <summary>The view, named after its table without spaces, with a field for each of the table's fields.</summary>
		public static TableView AddView(TableView view)
		{
			view.Name = view.Table.Name.Replace(" ", "");
			foreach (TableField field in view.Table.Fields)
			{
				TableViewField viewField = new TableViewField(view);
				viewField.Name = field.Name;
				viewField.TableField = field;
			}
			return view;
		}

		/// <summary>
		/// The composite table OrdersCustomers: one row per order with its customer looked up
		/// (the customer's CustomerID left out); its CompositeDefRelation is the lookup.
		/// </summary>
		public static CompositeTable AddOrdersCustomers(Schema schema, SimpleRelation customerOrders)
		{
			CompositeTable composite = new CompositeTable(schema);
			composite.Name = "OrdersCustomers";
			TableView ordersPart = AddView(new CompositeDefView(composite.CompositeTableDef, customerOrders.Child));
			TableView customersPart = AddView(new CompositeDefView(composite.CompositeTableDef, customerOrders.Parent));
			CompositeDefRelation lookup = new CompositeDefRelation(composite.CompositeTableDef, customerOrders);
			lookup.Parent = ordersPart;
			lookup.Child = customersPart;
			foreach (TableView part in new TableView[] { ordersPart, customersPart })
			{
				foreach (TableViewField partField in part.Fields)
				{
					if (part == customersPart && partField.Name == "CustomerID")
						continue;
					CompositeTableField field = new CompositeTableField(composite);
					field.Name = partField.Name;
					field.DataType = partField.TableField.DataType;
					field.TableViewField = partField;
				}
			}
			return composite;
		}
	}
}
