/*
 * Checks that UnboundDataReader serves a two-row in-memory DataTable through the data-reader
 * members: first the column metadata before any Read, then typed, indexed and bulk access on each
 * row, then the end of the data and closing.
 */
using System;
using System.Data;
using App.Data;
using Xunit;

namespace AppData.Tests
{
	public class UnboundDataReaderTests
	{
		private static DataTable MakeTable()
		{
			DataTable table = new DataTable("Customers");
			table.Columns.Add("CustomerID", typeof(string));
			table.Columns.Add("Orders", typeof(int));
			table.Columns.Add("Region", typeof(string));
			table.Rows.Add("ALFKI", 6, "BC");
			// The second row's null Region is the value IsDBNull(2) detects.
			table.Rows.Add("ANATR", 4, DBNull.Value);
			return table;
		}

		[Fact]
		public void ReadsEveryRowColumnAndType()
		{
			UnboundDataReader reader = new UnboundDataReader(MakeTable());

			Assert.Equal(3, reader.FieldCount);
			Assert.Equal("Orders", reader.GetName(1));
			Assert.Equal(2, reader.GetOrdinal("Region"));
			Assert.Equal(typeof(int), reader.GetFieldType(1));

			Assert.True(reader.Read());
			Assert.Equal("ALFKI", reader.GetString(0));
			Assert.Equal(6, reader.GetInt32(1));
			Assert.Equal("BC", reader["Region"]);
			object[] values = new object[3];
			Assert.Equal(3, reader.GetValues(values));
			Assert.Equal(new object[] { "ALFKI", 6, "BC" }, values);

			Assert.True(reader.Read());
			Assert.Equal("ANATR", reader[0]);
			Assert.True(reader.IsDBNull(2));

			Assert.False(reader.Read());
			// A Read past the end keeps returning false rather than throwing, and there is no
			// second result set.
			Assert.False(reader.Read());
			Assert.False(reader.NextResult());
		}

		[Fact]
		public void CloseEndsTheReader()
		{
			UnboundDataReader reader = new UnboundDataReader(MakeTable());
			Assert.False(reader.IsClosed);
			reader.Close();
			Assert.True(reader.IsClosed);
		}
	}
}
