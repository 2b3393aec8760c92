/*
 * Exercises editing on a data set named Shop filled from a fresh SQLite file per test. It covers
 * edits and cancelling them, the row callbacks and list notices they raise, adding and deleting
 * rows, record- and field-level constraints, the calculated StockValue field, Compute, rejecting
 * and accepting changes, and batches undone through the rowset session. StockValue exists only in
 * the Products view, so tests that read it go through GetTableView; the rest mostly use GetTable.
 * Tests change the schema (RowPrototype, DefaultValue, AllowDelete, constraints) before calling
 * Fill, since each Fill builds a new data set from the schema as it stands.
 */
using System;
using System.IO;
using App.Data;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;
using Xunit;

namespace AppData.Tests
{
	/// <summary>
	/// Editing the rows of a data set filled from the Northwind subset (data/nwind.sql) in a
	/// temporary SQLite file: the table Products (with a calculated StockValue) and Orders.
	/// </summary>
	public class EditingTests : IDisposable
	{
		readonly string database = Path.Combine(Path.GetTempPath(), "appdata-edit-" + Guid.NewGuid().ToString("N") + ".db");
		readonly Schema schema = new Schema();
		/// <summary>
		/// Kept so tests can change the Products definition before filling.
		/// </summary>
		readonly DbTable products;

		public EditingTests()
		{
			Northwind.CreateDatabase(database);
			Northwind.AddConnection(schema, database);
			products = Northwind.AddTable(schema, "Products", "ProductID Int32", "ProductName String", "UnitPrice Single", "UnitsInStock Int16", "Discontinued Boolean");
			Northwind.AddTable(schema, "Orders", "OrderID Int32", "CustomerID String", "Freight Single");
			DataSetDef dataSet = new DataSetDef(schema);
			dataSet.Name = "Shop";
			// One view per table, later found under the table's name.
			foreach (Table table in schema.Tables)
				Northwind.AddView(new TableView(dataSet, table));
			// StockValue has no database column: it is computed from two table fields as a Double,
			// so price 18 and stock 39 give 702.
			TableViewField stockValue = new TableViewField(dataSet.TableViews["Products"]);
			stockValue.Name = "StockValue";
			stockValue.DataType = "Double";
			stockValue.CalculationExpression = "UnitPrice * UnitsInStock";
		}

		public void Dispose()
		{
			File.Delete(database);
		}

		C1DataSet Fill()
		{
			C1DataSet dataSet = new C1DataSet(schema, "Shop");
			dataSet.Fill();
			return dataSet;
		}

		/// <summary>
		/// Adds one constraint with its expression and the message reported when it fails; the
		/// collection may be record-level, field-level or a single field's.
		/// </summary>
		static void AddConstraint(ConstraintCollection constraints, string expression, string error)
		{
			ConstraintInfo constraint = new ConstraintInfo();
			constraint.Expression = expression;
			constraint.ErrorDescription = error;
			constraints.Add(constraint);
		}

		[Fact]
		public void EndEditKeepsTheValueAndCancelEditRestoresIt()
		{
			C1DataTable table = Fill().GetTable("Products");
			C1DataRow row = table.Rows[0];

			row.BeginEdit();
			row["ProductName"] = "Tea";
			row.EndEdit();
			Assert.Equal("Tea", row["ProductName"]);
			// A committed edit leaves the row Modified.
			Assert.Equal(DataRowStateEnum.Modified, row.RowState);

			row.BeginEdit();
			row["ProductName"] = "Coffee";
			row[2] = 7f;
			// CancelEdit returns every field, the index-set UnitPrice included, to its state at
			// BeginEdit, which keeps the committed Tea rather than the fetched name.
			row.CancelEdit();
			Assert.Equal("Tea", row["ProductName"]);
			Assert.Equal(18f, row["UnitPrice"]);

			// Setting a field back to the value it had before the edit keeps that value.
			row.BeginEdit();
			row["ProductName"] = "Coffee";
			row["ProductName"] = "Tea";
			row.EndEdit();
			Assert.Equal("Tea", row["ProductName"]);
		}

		[Fact]
		public void ChangeOfATableRowIsToldToTheViewListsShowingIt()
		{
			C1DataSet dataSet = Fill();
			C1DataTable table = dataSet.GetTable("Products");
			// The list a bound control would use; its ListChanged events show what such controls
			// are told.
			System.ComponentModel.IBindingList viewList = (System.ComponentModel.IBindingList)dataSet.GetTableView("Products").GetList();
			System.Collections.Generic.List<string> notices = new System.Collections.Generic.List<string>();
			viewList.ListChanged += delegate(object sender, System.ComponentModel.ListChangedEventArgs e) { notices.Add(e.ListChangedType + " " + e.NewIndex); };

			// Set on the table row without BeginEdit; the view's list reports a single ItemChanged
			// at index 2.
			table.Rows[2]["ProductName"] = "Syrup";

			Assert.Equal(new string[] { "ItemChanged 2" }, notices);
		}

		/// <summary>A row that lists the callbacks the editing actions make on it (clones share the list).</summary>
		class RecordingRow : C1DataRow
		{
			internal System.Collections.Generic.List<string> Calls = new System.Collections.Generic.List<string>();
			protected internal override void OnPreBeginEdit() => Calls.Add("PreBeginEdit");
			protected internal override void OnPostBeginEdit() => Calls.Add("PostBeginEdit");
			protected internal override void OnPreFirstChange() => Calls.Add("PreFirstChange");
			protected internal override void OnPostFirstChange() => Calls.Add("PostFirstChange");
			/// <summary>
			/// val is passed by ref, so an override could change the value being set; here it is
			/// only recorded.
			/// </summary>
			protected internal override void OnPreFieldChanged(int fieldNo, ref object val) => Calls.Add("PreFieldChanged " + fieldNo + " " + val);
			protected internal override void OnPostFieldChanged(int fieldNo, object val, object oldVal) => Calls.Add("PostFieldChanged " + oldVal + ">" + val);
			protected internal override void OnPreEndEdit(bool modified) => Calls.Add("PreEndEdit " + modified);
			protected internal override void OnPostEndEdit(bool modified) => Calls.Add("PostEndEdit " + modified);
			protected internal override void OnPostAddNew(DataItem parentRow) => Calls.Add("PostAddNew");
			protected internal override void OnPreDelete() => Calls.Add("PreDelete");
			/// <summary>
			/// Index 1 of the values given at deletion is ProductName.
			/// </summary>
			protected internal override void OnPostDelete(object[] values) => Calls.Add("PostDelete " + values[1]);
		}

		[Fact]
		public void EditAndDeleteCallTheRowsCallbacksInOrder()
		{
			RecordingRow prototype = new RecordingRow();
			// Set before Fill, so the filled Products rows come from this prototype.
			products.RowPrototype = prototype;
			C1DataRow row = Fill().GetTable("Products").Rows[1];

			// Field 1 is ProductName; PostFieldChanged gets the old and new names, and PostDelete
			// the committed Beer.
			row["ProductName"] = "Beer";
			row.EndEdit();
			row.Delete();

			// The first change starts the edit.
			Assert.Equal(new string[] { "PreBeginEdit", "PostBeginEdit", "PreFirstChange", "PostFirstChange",
				"PreFieldChanged 1 Beer", "PostFieldChanged Chang>Beer", "PreEndEdit True", "PostEndEdit True",
				"PreDelete", "PostDelete Beer" }, prototype.Calls);
		}

		[Fact]
		public void RowAddedThroughTheBoundListIsToldItWasAdded()
		{
			RecordingRow prototype = new RecordingRow();
			products.RowPrototype = prototype;
			C1DataTable table = Fill().GetTable("Products");

			// Only PostAddNew is recorded: filling called no callbacks, and the list's AddNew
			// opens no edit.
			DataItem item = (DataItem)((System.ComponentModel.IBindingList)table.GetList()).AddNew();

			Assert.Equal(new string[] { "PostAddNew" }, prototype.Calls);
			// The new row takes index 6, after the six fetched products.
			Assert.Same(item, table.Rows[6].DataItem);
		}

		[Fact]
		public void AddNewGivesTheFieldsDefaultsAndEndEditAddsTheRow()
		{
			// A default may be a string converted to the field's type, Int16 here, or a value of
			// that type.
			products.Fields["UnitsInStock"].DefaultValue = "12";
			products.Fields["Discontinued"].DefaultValue = false;
			C1DataTable table = Fill().GetTable("Products");

			C1DataRow row = table.AddNew();
			Assert.Equal((short)12, row["UnitsInStock"]);
			Assert.Equal(false, row["Discontinued"]);
			// Before EndEdit the new row is Detached yet already counted in Rows.
			Assert.Equal(DataRowStateEnum.Detached, row.RowState);
			Assert.Equal(7, table.Rows.Count);
			row["ProductID"] = 100;
			row["ProductName"] = "Rooibos";
			row.EndEdit();
			Assert.Equal(DataRowStateEnum.Added, row.RowState);
			// EndEdit commits it into the key index, so Find(100) returns this row.
			Assert.Same(row, table.Rows.Find(100));

			// A new row whose add is cancelled leaves the table.
			C1DataRow cancelled = table.AddNew();
			cancelled.CancelEdit();
			Assert.Equal(7, table.Rows.Count);
			Assert.Equal(-1, table.Rows.IndexOf(cancelled));
			// So does one added through the view (which holds the six rows fetched), with its view row.
			C1DataTable view = table.DataSet.GetTableView("Products");
			cancelled = view.AddNew();
			cancelled["ProductName"] = "Mate";
			cancelled.CancelEdit();
			// Six in the view; the table keeps seven, counting the row committed earlier.
			Assert.Equal(6, view.Rows.Count);
			Assert.Equal(7, table.Rows.Count);
		}

		[Fact]
		public void NewRowWithoutARequiredValueIsNotAdded()
		{
			C1DataSet dataSet = Fill();
			Exception error = null;
			// EndEdit reports its failure through the Error event instead of throwing, so the test
			// captures it there.
			dataSet.Error += delegate(object sender, System.Threading.ThreadExceptionEventArgs e) { error = e.Exception; };
			C1DataTable table = dataSet.GetTable("Products");

			C1DataRow row = table.AddNew();
			row["ProductName"] = "Rooibos";
			row.EndEdit();

			Assert.IsType<InvalidDataOperationException>(error);
			// The message names ProductID, the key left unset, and the row stays out of the table.
			Assert.Contains("ProductID", error.Message);
			Assert.Equal(DataRowStateEnum.Detached, row.RowState);
			Assert.Null(table.Rows.Find(100));
		}

		[Fact]
		public void DeleteRemovesTheRowAndKeepsTheOthersIndexes()
		{
			C1DataTable table = Fill().GetTable("Products");
			C1DataRow deleted = table.Rows[1];

			deleted.Delete();

			// The rows after the deleted one move up: ordinals stay 0 to 4 and each key still
			// finds the row at its index, product 3 now at index 1.
			Assert.Equal(5, table.Rows.Count);
			Assert.Equal(DataRowStateEnum.Deleted, deleted.RowState);
			Assert.Null(table.Rows.Find(2));
			for (int i = 0; i < table.Rows.Count; i++)
			{
				Assert.Equal(i, table.Rows[i].Ordinal);
				Assert.Same(table.Rows[i], table.Rows.Find(table.Rows[i]["ProductID"]));
			}
			Assert.Equal(3, table.Rows[1]["ProductID"]);
		}

		[Fact]
		public void DeleteIsRefusedWhereTheTableDisallowsIt()
		{
			// Set on the definition before Fill, so the filled table carries it.
			products.AllowDelete = false;
			C1DataTable table = Fill().GetTable("Products");

			DisabledOperationException error = Assert.Throws<DisabledOperationException>(() => table.Rows[0].Delete());
			// The exception names the refused operation and no row is removed.
			Assert.Equal(OperationEnum.Delete, error.Operation);
			Assert.Equal(6, table.Rows.Count);
		}

		[Fact]
		public void BrokenRecordConstraintLeavesTheRowsErrorText()
		{
			AddConstraint(products.ConstraintsRecordLevel, "UnitPrice >= 0", "Price must not be negative");
			C1DataSet dataSet = Fill();
			Exception error = null;
			dataSet.Error += delegate(object sender, System.Threading.ThreadExceptionEventArgs e) { error = e.Exception; };
			C1DataTable table = dataSet.GetTable("Products");
			C1DataRow row = table.Rows[0];

			// A broken record constraint doesn't throw from EndEdit: the message goes to RowError
			// and the Error event, GetErrors lists the row, and it stays Unchanged because nothing
			// was committed.
			row["UnitPrice"] = -1f;
			row.EndEdit();
			Assert.Equal("Price must not be negative", row.RowError);
			Assert.Equal("Price must not be negative", error.Message);
			Assert.Equal(new C1DataRow[] { row }, table.GetErrors());
			Assert.Equal(DataRowStateEnum.Unchanged, row.RowState);

			// Once the constraint holds, the edit ends and the error goes.
			row["UnitPrice"] = 2f;
			row.EndEdit();
			Assert.Equal("", row.RowError);
			Assert.Equal(2f, row["UnitPrice"]);
			Assert.Empty(table.GetErrors());

			// Cancelling the refused values takes their error away too.
			row["UnitPrice"] = -3f;
			row.EndEdit();
			// Cancelling after a refused EndEdit drops the pending -3 and its error together, and
			// the committed 2 returns.
			row.CancelEdit();
			Assert.Equal("", row.RowError);
			Assert.Equal(2f, row["UnitPrice"]);
		}

		[Fact]
		public void TableConstraintsHoldForEditsThroughAView()
		{
			AddConstraint(products.ConstraintsRecordLevel, "UnitPrice >= 0", "Price must not be negative");
			AddConstraint(products.Fields["ProductName"].Constraints, "Len(ProductName) > 2", "Name too short");
			C1DataRow row = Fill().GetTableView("Products").Rows[0];

			// A table field constraint applies to a view row at assignment and throws at once.
			Assert.Throws<InvalidDataOperationException>(() => row["ProductName"] = "X");
			Assert.Equal("Name too short", row.GetFieldError("ProductName"));
			row["UnitPrice"] = -1f;
			row.EndEdit();
			Assert.Equal("Price must not be negative", row.RowError);
			// As on the table, the refused record edit isn't committed.
			Assert.Equal(DataRowStateEnum.Unchanged, row.RowState);
		}

		[Fact]
		public void ConstraintOverAnUnknownFieldIsASchemaError()
		{
			// Weight isn't a Products field; ObjectName names the table whose constraint failed.
			AddConstraint(products.ConstraintsRecordLevel, "Weight > 0", "No weight");

			SchemaException error = Assert.Throws<SchemaException>(() => Fill().GetTable("Products"));
			Assert.Equal("Products", error.ObjectName);
		}

		[Fact]
		public void BrokenFieldConstraintRefusesTheValue()
		{
			// Field-level expressions are checked as each value is set, unlike record-level ones,
			// checked at EndEdit.
			AddConstraint(products.ConstraintsFieldLevel, "UnitsInStock >= 0", "Stock must not be negative");
			AddConstraint(products.Fields["ProductName"].Constraints, "Len(ProductName) > 2", "Name too short");
			C1DataRow row = Fill().GetTable("Products").Rows[0];

			InvalidDataOperationException error = Assert.Throws<InvalidDataOperationException>(() => row["UnitsInStock"] = (short)-5);
			Assert.Equal("Stock must not be negative", error.Message);
			Assert.Equal("Stock must not be negative", row.GetFieldError("UnitsInStock"));
			Assert.Throws<InvalidDataOperationException>(() => row["ProductName"] = "X");
			Assert.Equal("Name too short", row.GetFieldError("ProductName"));
			// The refused values never reached the row, so EndEdit keeps the fetched stock of 39
			// and the fetched name.
			row.EndEdit();
			Assert.Equal((short)39, row["UnitsInStock"]);
			Assert.Equal("Chai", row["ProductName"]);

			// A value that keeps the constraints clears the field's error.
			row["UnitsInStock"] = (short)5;
			Assert.Equal("", row.GetFieldError("UnitsInStock"));
		}

		[Fact]
		public void CalculatedFieldFollowsTheFieldsItReads()
		{
			C1DataSet dataSet = Fill();
			C1DataTable view = dataSet.GetTableView("Products");
			// 18 * 39 = 702 is computed at fill without changing the row's state.
			Assert.Equal(18.0 * 39, view.Rows[0]["StockValue"]);
			Assert.Equal(DataRowStateEnum.Unchanged, view.Rows[0].RowState);
			Assert.Equal(19.0 * 17, view.Rows[1]["StockValue"]);

			C1DataRow row = view.Rows[0];
			row["UnitsInStock"] = (short)10;
			row.EndEdit();
			// Changing UnitsInStock reruns the calculation, 18 * 10 = 180, and the edit through
			// the view reaches the table row.
			Assert.Equal(180.0, row["StockValue"]);
			Assert.Equal((short)10, dataSet.GetTable("Products").Rows[0]["UnitsInStock"]);

			// A value set in the field itself stands until the row or the table is refreshed.
			row["StockValue"] = 0.0;
			view.Rows[1]["StockValue"] = 0.0;
			Assert.Equal(0.0, row["StockValue"]);
			row.Refresh();
			Assert.Equal(180.0, row["StockValue"]);
			// Refreshing the view recalculates every row, so row 1 is back to 19 * 17 = 323.
			view.Refresh();
			Assert.Equal(19.0 * 17, view.Rows[1]["StockValue"]);

			// Where its condition does not hold, the calculation leaves the field alone.
			schema.DataSetDefs["Shop"].TableViews["Products"].Fields["StockValue"].CalculationCondition = "Discontinued = false";
			// A new fill applies the condition.
			dataSet = Fill();
			view = dataSet.GetTableView("Products");
			// Row 3 is discontinued, so StockValue stays DBNull; row 4 is not: 25 * 120 = 3000.
			Assert.Equal(DBNull.Value, view.Rows[3]["StockValue"]);
			Assert.Equal(25.0 * 120, view.Rows[4]["StockValue"]);
		}

		[Fact]
		public void CalculationThatFiresEventsTellsTheRowOfItsChange()
		{
			TableView products = schema.DataSetDefs["Shop"].TableViews["Products"];
			// With CalculationFireEvent the calculated field's change also goes through the row's
			// field callbacks.
			products.Fields["StockValue"].CalculationFireEvent = true;
			RecordingRow prototype = new RecordingRow();
			products.RowPrototype = prototype;
			C1DataRow row = Fill().GetTableView("Products").Rows[0];
			// Clears the calls made while filling, leaving only those of the assignment.
			prototype.Calls.Clear();

			row["UnitsInStock"] = (short)10;

			// Field 5 is StockValue, after the five table fields. Its change nests inside that of
			// UnitsInStock (field 3): both Pre calls come first, then StockValue's Post (702 to
			// 180) before UnitsInStock's (39 to 10).
			Assert.Equal(new string[] { "PreFieldChanged 3 10", "PreFieldChanged 5 180", "PostFieldChanged 702>180", "PostFieldChanged 39>10" },
				prototype.Calls.FindAll(call => call.StartsWith("P") && call.Contains("FieldChanged")));
		}

		[Fact]
		public void ComputeSumsAFieldOverTheTable()
		{
			C1DataTable orders = Fill().GetTable("Orders");

			// Compute takes an aggregate expression, a result type and a filter that may be null
			// or empty; the Single freights are summed as double and compared to three decimals.
			Assert.Equal(32.38 + 11.61 + 65.83, (double)orders.Compute("Sum(Freight)", typeof(double), null), 3);
			Assert.Equal(11.61, (double)orders.Compute("Sum(Freight)", typeof(double), "CustomerID = 'ALFKI'"), 3);
			Assert.Equal(3, orders.Compute("Count(OrderID)", typeof(int), ""));

			orders.Rows[0].Delete();
			// A deleted row drops out of the sum.
			Assert.Equal(11.61 + 65.83, (double)orders.Compute("Sum(Freight)", typeof(double), null), 3);
		}

		[Fact]
		public void ComputeWithAnUnknownFieldThrows()
		{
			C1DataTable orders = Fill().GetTable("Orders");

			// Any exception type satisfies the assert.
			Assert.ThrowsAny<Exception>(() => orders.Compute("Sum(Weight)", typeof(double), null));
		}

		[Fact]
		public void RejectChangesRestoresTheFetchedValues()
		{
			C1DataSet dataSet = Fill();
			C1DataTable table = dataSet.GetTable("Products");
			// Four kinds of change: a committed edit, an open edit, a delete and an uncommitted
			// new row.
			table.Rows[0]["ProductName"] = "Tea";
			table.Rows[0].EndEdit();
			table.Rows[1]["UnitPrice"] = 1f;
			table.Rows[4].Delete();
			table.AddNew()["ProductID"] = 100;
			C1DataTable view = dataSet.GetTableView("Products");
			int resets = 0;
			((System.ComponentModel.IBindingList)view.GetList()).ListChanged += delegate(object sender, System.ComponentModel.ListChangedEventArgs e)
			{
				if (e.ListChangedType == System.ComponentModel.ListChangedType.Reset)
					resets++;
			};

			// Undoes all four and raises at least one Reset on the view's list.
			table.RejectChanges();

			Assert.Equal("Chai", table.Rows[0]["ProductName"]);
			Assert.Equal(19f, table.Rows[1]["UnitPrice"]);
			Assert.Equal(DataRowStateEnum.Unchanged, table.Rows[0].RowState);
			// The deleted row is back and the added one gone, in the table and in its view.
			Assert.Equal(6, table.Rows.Count);
			Assert.Equal(6, view.Rows.Count);
			Assert.Null(table.Rows.Find(100));
			for (int i = 0; i < 6; i++)
			{
				// The fetched keys run 1 to 6 in row order, so Find(i + 1) must give row i, and
				// the view rows match by position.
				Assert.Same(table.Rows[i], table.Rows.Find(i + 1));
				Assert.Equal(table.Rows[i]["ProductName"], view.Rows[i]["ProductName"]);
			}
			Assert.NotEqual(0, resets);

			// One row rolls back alone; the session rolls back every table.
			table.Rows[2]["ProductName"] = "Syrup";
			table.Rows[2].RejectChanges();
			Assert.Equal("Aniseed Syrup", table.Rows[2]["ProductName"]);
			table.Rows[3]["ProductName"] = "Gumbo";
			table.Rows[3].EndEdit();
			// The session's RejectChanges also rolls back row 3's committed edit.
			dataSet.DiagramSession.RowsetSession.RejectChanges();
			Assert.Equal("Chef Anton's Gumbo Mix", table.Rows[3]["ProductName"]);
		}

		[Fact]
		public void AcceptChangesMakesTheValuesTheRowsOwn()
		{
			C1DataTable table = Fill().GetTable("Products");
			table.Rows[0]["ProductName"] = "Tea";

			// AcceptChanges commits the open edit and makes its values the originals, so
			// RejectChanges then has nothing to undo.
			table.AcceptChanges();
			table.RejectChanges();

			Assert.Equal("Tea", table.Rows[0]["ProductName"]);
			Assert.Equal(DataRowStateEnum.Unchanged, table.Rows[0].RowState);
		}

		[Fact]
		public void BatchThatFailsIsUndoneThroughTheSession()
		{
			AddConstraint(products.ConstraintsRecordLevel, "UnitPrice >= 0", "Price must not be negative");
			C1DataSet dataSet = Fill();
			RowsetSession session = dataSet.DiagramSession.RowsetSession;
			C1DataTable table = dataSet.GetTable("Products");

			// A batch that holds ends with every changed row committed.
			session.IsBatching = true;
			table.Rows[0]["UnitPrice"] = 20f;
			table.Rows[1]["UnitPrice"] = 21f;
			// Ending the batch with every constraint holding commits both rows, which stay
			// Modified.
			session.IsBatching = false;
			Assert.Equal(20f, table.Rows[0]["UnitPrice"]);
			Assert.Equal(21f, table.Rows[1]["UnitPrice"]);
			Assert.Equal(DataRowStateEnum.Modified, table.Rows[1].RowState);

			// One row that breaks a constraint undoes the whole batch, deletes included: of a row
			// edited in it, and of a row changed before it.
			C1DataRow first = table.Rows[0], second = table.Rows[1], third = table.Rows[2];
			session.IsBatching = true;
			first["UnitPrice"] = 30f;
			first["ProductName"] = "Tea";
			C1DataRow added = table.AddNew();
			added["ProductID"] = 100;
			added["ProductName"] = "Kvas";
			first.Delete();
			second.Delete();
			third["UnitPrice"] = -1f;
			// The third row's negative price fails when the batch ends, so all of it is undone.
			// The new row and both deletes vanish. The first row returns to 20 and its earlier
			// name, the second to 21 and the third to its fetched 10. Only the third keeps the
			// constraint's message as RowError.
			session.IsBatching = false;
			Assert.Equal(6, table.Rows.Count);
			Assert.Null(table.Rows.Find(100));
			Assert.Equal(20f, table.Rows[0]["UnitPrice"]);
			Assert.Equal("Chai", table.Rows[0]["ProductName"]);
			Assert.Equal(21f, table.Rows[1]["UnitPrice"]);
			Assert.Equal(10f, table.Rows[2]["UnitPrice"]);
			Assert.Equal("Price must not be negative", table.Rows[2].RowError);
		}

		[Fact]
		public void ValueOfTheWrongTypeIsRefused()
		{
			C1DataRow row = Fill().GetTable("Products").Rows[0];

			// Text that can't be parsed as Int16 throws FormatException; an object of another type
			// throws InvalidCastException. Neither reaches the row, so EndEdit keeps 39.
			Assert.Throws<FormatException>(() => row["UnitsInStock"] = "many");
			Assert.Throws<InvalidCastException>(() => row["UnitsInStock"] = new object());
			row.EndEdit();
			Assert.Equal((short)39, row["UnitsInStock"]);
		}
	}
}
