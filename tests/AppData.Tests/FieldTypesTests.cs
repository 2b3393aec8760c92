/*
 * Checks the static mappings between .NET types, OleDbType and DbType, name lookups in the
 * DotNetFieldTypes and OleDBFieldTypes catalogs, and how SqlDialectInfo turns NameQuote into left
 * and right quotation marks. Each test builds its own objects, so the tests share no state.
 */
using System;
using System.Data;
using System.Data.OleDb;
using App.Data;
using App.Data.SchemaObjects;
using Xunit;

namespace AppData.Tests
{
	public class FieldTypesTests
	{
		[Fact]
		public void MapsDotNetOleDbAndDbTypes()
		{
			Assert.Equal(OleDbType.Integer, FieldTypes.StdTypeToOleDBType(typeof(int)));
			// char maps to an unsigned type in both mappings checked here: UnsignedInt for
			// OleDbType, and UInt16 for DbType below.
			Assert.Equal(OleDbType.UnsignedInt, FieldTypes.StdTypeToOleDBType(typeof(char)));
			Assert.Equal(OleDbType.Variant, FieldTypes.StdTypeToOleDBType(typeof(object)));

			Assert.Equal(typeof(string), FieldTypes.OleDBTypeToStdType(OleDbType.VarWChar));
			Assert.Equal(typeof(decimal), FieldTypes.OleDBTypeToStdType(OleDbType.Currency));
			// Empty gives object, the same fallback that an unknown name gives in the next test.
			Assert.Equal(typeof(object), FieldTypes.OleDBTypeToStdType(OleDbType.Empty));

			Assert.Equal(DbType.UInt16, FieldTypes.StdTypeToDBType(typeof(char)));
			Assert.Equal(DbType.Guid, FieldTypes.StdTypeToDBType(typeof(Guid)));
			// A byte array is expected as DbType.Object, not DbType.Binary.
			Assert.Equal(DbType.Object, FieldTypes.StdTypeToDBType(typeof(byte[])));
		}

		[Fact]
		public void FindsTypesByTheirNames()
		{
			FieldTypes dotNet = FieldTypes.DotNetFieldTypes;
			Assert.Equal(typeof(int), dotNet.GetTypeObjectByName("Int32"));
			Assert.Equal("DateTime", dotNet.GetTypeNameAt(dotNet.GetIndexOf(typeof(DateTime))));
			// Names are matched case-sensitively; an unknown name gives object.
			Assert.Equal(typeof(object), dotNet.GetTypeObjectByName("int32"));

			FieldTypes oleDb = FieldTypes.OleDBFieldTypes;
			Assert.Equal(OleDbType.VarWChar, oleDb.GetTypeObjectByName("VarWChar"));
			Assert.Equal("BigInt", oleDb.GetTypeNameForObject(OleDbType.BigInt));
			// A type with no catalog name gives the UnsupportedTypeName message text instead of
			// throwing.
			Assert.Equal(ErrorMessages.UnsupportedTypeName, dotNet.GetTypeNameForObject(typeof(object)));
		}

		[Fact]
		public void NameQuoteGivesTheQuotationMarks()
		{
			SqlDialectInfo dialect = new SqlDialectInfo();
			Assert.Equal("[", dialect.LeftNameQuotationMark);
			Assert.Equal("]", dialect.RightNameQuotationMark);

			// Each NameQuote value sets both marks at once, and None gives empty strings.
			dialect.NameQuote = SqlQuoteEnum.DoubleQuote;
			Assert.Equal("\"", dialect.LeftNameQuotationMark);
			Assert.Equal("\"", dialect.RightNameQuotationMark);

			dialect.NameQuote = SqlQuoteEnum.None;
			Assert.Equal("", dialect.LeftNameQuotationMark);

			dialect.ResetToDefaults();
			Assert.Equal(SqlQuoteEnum.Brackets, dialect.NameQuote);
		}
	}
}
