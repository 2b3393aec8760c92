// Stand-in for ADODB's Recordset, Fields and Field (the ADO COM library cannot be had here): only the
// members the project calls. Open runs the SQL for real through SQLite (Mono.Data.Sqlite) and keeps
// the rows it reads.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using Mono.Data.Sqlite;

namespace ADODB
{
    public enum DataTypeEnum
    {
        adSmallInt = 2, adInteger = 3, adSingle = 4, adDouble = 5, adCurrency = 6, adDate = 7,
        adBoolean = 11, adDecimal = 14, adTinyInt = 16, adUnsignedTinyInt = 17, adBigInt = 20, adBinary = 128,
        adNumeric = 131, adVarWChar = 202, adLongVarChar = 201
    }

    public enum CommandTypeEnum { adCmdText = 1 }
    public enum CursorLocationEnum { adUseClient = 3 }
    public enum CursorTypeEnum { adOpenDynamic = 2 }
    public enum LockTypeEnum { adLockOptimistic = 3 }
    public enum ConnectModeEnum { adModeShareDenyRead = 4 }

    public class Field
    {
        internal Field(string name, DataTypeEnum type) { Name = name; Type = type; }
        public string Name { get; }
        public DataTypeEnum Type { get; }
    }

    public class Fields
    {
        readonly List<Field> list = new List<Field>();
        internal void Add(Field f) { list.Add(f); }
        public int Count => list.Count;
        public Field this[int index] => list[index];
    }

    public class Recordset
    {
        readonly List<object[]> rows = new List<object[]>();
        int position;

        public Fields Fields { get; } = new Fields();
        public int RecordCount => rows.Count;
        /// <summary>Nothing here moves before the first record, so BOF holds only when there is none.</summary>
        public bool BOF => rows.Count == 0;
        public bool EOF => position >= rows.Count;

        public void MoveFirst() { position = 0; }
        public void MoveLast() { position = Math.Max(rows.Count - 1, 0); }

        /// <summary>Reads up to count rows from the current one on as an array indexed (field, row)
        /// and moves past them.</summary>
        public object GetRows(int count)
        {
            int n = Math.Min(count, rows.Count - position);
            var result = new object[Fields.Count, n];
            for (int r = 0; r < n; r++)
                for (int c = 0; c < Fields.Count; c++)
                    result[c, r] = rows[position + r][c];
            position += n;
            return result;
        }

        /// <summary>Runs sql against the database that the connection string's Data Source names.
        /// An appSetting whose key is that file's name (such as NWind.mdb) points it at another
        /// file, relative to the program's folder; a file ending in .sql is a script loaded into
        /// an in-memory database, any other an SQLite database.</summary>
        public void Open(string sql, string connectionString)
        {
            using (var conn = Connect(connectionString))
            using (var cmd = new SqliteCommand(sql, conn))
            using (var reader = cmd.ExecuteReader())
            {
                for (int i = 0; i < reader.FieldCount; i++)
                    Fields.Add(new Field(reader.GetName(i), TypeOf(reader.GetFieldType(i), reader.GetDataTypeName(i))));
                while (reader.Read())
                {
                    var row = new object[reader.FieldCount];
                    reader.GetValues(row);
                    rows.Add(row);
                }
            }
        }

        static SqliteConnection Connect(string connectionString)
        {
            var builder = new System.Data.Common.DbConnectionStringBuilder { ConnectionString = connectionString };
            string source = Convert.ToString(builder["Data Source"]);
            string name = source.Substring(source.LastIndexOfAny(new[] { '\\', '/' }) + 1);
            string path = ConfigurationManager.AppSettings[name] ?? source;
            path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path);
            bool script = path.EndsWith(".sql", StringComparison.OrdinalIgnoreCase);
            var conn = new SqliteConnection(script ? "Data Source=:memory:" : "Data Source=" + path + ";FailIfMissing=True");
            conn.Open();
            if (script)
                using (var load = new SqliteCommand(File.ReadAllText(path), conn))
                    load.ExecuteNonQuery();
            return conn;
        }

        static DataTypeEnum TypeOf(Type type, string declared)
        {
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Int16: return DataTypeEnum.adSmallInt;
                case TypeCode.Int32: return DataTypeEnum.adInteger;
                case TypeCode.Int64: return DataTypeEnum.adBigInt;
                case TypeCode.Byte: return DataTypeEnum.adUnsignedTinyInt;
                case TypeCode.Single: return DataTypeEnum.adSingle;
                case TypeCode.Double: return DataTypeEnum.adDouble;
                case TypeCode.Decimal: return DataTypeEnum.adDecimal;
                case TypeCode.DateTime: return DataTypeEnum.adDate;
                case TypeCode.Boolean: return DataTypeEnum.adBoolean;
                case TypeCode.String:
                    return declared != null && declared.ToUpperInvariant().Contains("TEXT") ? DataTypeEnum.adLongVarChar : DataTypeEnum.adVarWChar;
                default: return DataTypeEnum.adBinary;
            }
        }
    }
}
