using System;
using System.Collections;
using System.Globalization;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// The findings of a check of a schema: message codes (CheckCodes) and, at the same
	/// index, the argument each message is formatted with (Consts.FormatWarning).
	/// </summary>
	internal class SchemaChecker
	{
		private ArrayList codes = new ArrayList();
		private ArrayList arguments = new ArrayList();
		private int errorCount;
		private int warningCount;
		// The findings of the object being checked, written after its heading when there are any.
		private ArrayList errors = new ArrayList();
		private ArrayList warnings = new ArrayList();

		internal ArrayList Codes
		{
			get { return codes; }
		}

		internal ArrayList Arguments
		{
			get { return arguments; }
		}

		internal void Add(int code, object argument)
		{
			codes.Add(code);
			arguments.Add(argument);
		}

		/// <summary>
		/// Checks the schema's tables, data set definitions, relations and connections. Each
		/// object with findings gets its heading ("Table: {0}"...) followed by its errors, then
		/// the heading of its warnings followed by them; the report starts with "Verifying..."
		/// and ends with the totals. Returns whether no error was found.
		/// </summary>
		internal bool Check(Schema schema)
		{
			codes.Clear();
			arguments.Clear();
			errorCount = warningCount = 0;
			Add(CheckCodes.VerifyingCode, null);

			foreach (Table table in schema.Tables)
			{
				if (IsEmpty(table.Name))
					Error(2, null);
				else if (!IsUnique(schema.Tables, table.Name))
					Error(18, table.Name);
				DbTable dbTable = table as DbTable;
				if (dbTable != null)
				{
					bool hasConnection = dbTable.Connection != null, hasDbTableName = !IsEmpty(dbTable.DbTableName);
					if (dbTable.DataMode == DataModeEnum.Bound && !(hasConnection && hasDbTableName))
						Error(3, null);
					else if (dbTable.DataMode == DataModeEnum.SqlBased && !(hasConnection && !hasDbTableName))
						Error(4, null);
					else if (dbTable.DataMode == DataModeEnum.Unbound && (hasConnection || hasDbTableName))
						Error(5, null);
					if (dbTable.DataMode != DataModeEnum.SqlBased && !IsEmpty(dbTable.SelectCommandText))
						Error(23, null);
				}
				bool hasKey = false;
				foreach (TableField field in table.Fields)
					hasKey |= field.PrimaryKey;
				if (!hasKey && table.Fields.Count != 0 && !table.ReadOnly)
					Error(19, null);
				if (table.Fields.Count == 0)
					Warning(60, null);
				Flush(CheckCodes.TableHeadingCode, 59, table.Name);
			}

			foreach (DataSetDef dataSetDef in schema.DataSetDefs)
			{
				if (IsEmpty(dataSetDef.Name))
					Error(29, null);
				else if (!IsUnique(schema.DataSetDefs, dataSetDef.Name))
					Error(36, null);
				bool unnamed = false;
				foreach (TableView tableView in dataSetDef.TableViews)
				{
					if (tableView.Table == null)
						Error(30, tableView.Name);
					if (IsEmpty(tableView.Name))
						unnamed = true;
					else if (!IsUnique(dataSetDef.TableViews, tableView.Name))
						Error(33, tableView.Name);
				}
				if (unnamed)
					Error(32, null);
				unnamed = false;
				foreach (ViewRelation viewRelation in dataSetDef.ViewRelations)
				{
					if (viewRelation.Relation == null)
						Error(31, viewRelation.Name);
					if (IsEmpty(viewRelation.Name))
						unnamed = true;
					else if (!IsUnique(dataSetDef.ViewRelations, viewRelation.Name))
						Error(35, viewRelation.Name);
				}
				if (unnamed)
					Error(34, null);
				if (dataSetDef.TableViews.Count == 0)
					Warning(63, null);
				Flush(CheckCodes.DataSetHeadingCode, 62, dataSetDef.Name);
			}

			foreach (Relation relation in schema.Relations)
			{
				if (IsEmpty(relation.Name))
					Error(44, null);
				else if (!IsUnique(schema.Relations, relation.Name))
					Error(51, null);
				if (relation.Parent == null)
					Error(45, null);
				if (relation.Child == null)
					Error(46, null);
				SimpleRelation simpleRelation = relation as SimpleRelation;
				if (simpleRelation != null)
				{
					for (int i = 0; i < simpleRelation.Joins.Count; i++)
					{
						JoinCondition join = simpleRelation.Joins[i];
						if (join.ParentField == null)
							Error(49, i);
						if (join.ChildField == null)
							Error(50, i);
						if (join.ParentField != null && join.ChildField != null && join.ParentField.Type != join.ChildField.Type)
							Error(52, i);
					}
					if (simpleRelation.Joins.Count == 0)
						Warning(66, null);
				}
				Flush(CheckCodes.RelationHeadingCode, 65, relation.Name);
			}

			foreach (Connection connection in schema.Connections)
			{
				if (IsEmpty(connection.Name))
					Error(56, null);
				else if (!IsUnique(schema.Connections, connection.Name))
					Error(57, null);
				if (IsEmpty(connection.ConnectionString))
					Warning(69, null);
				Flush(CheckCodes.ConnectionHeadingCode, 68, connection.Name);
			}

			Add(CheckCodes.TotalsCode, new object[] { errorCount, warningCount });
			return errorCount == 0;
		}

		private void Error(int code, object argument)
		{
			errors.Add(new object[] { code, argument });
		}

		private void Warning(int code, object argument)
		{
			warnings.Add(new object[] { code, argument });
		}

		/// <summary>Writes the findings of one object under its headings and counts them.</summary>
		private void Flush(int headingCode, int warningHeadingCode, string name)
		{
			if (errors.Count != 0)
				Add(headingCode, name);
			foreach (object[] finding in errors)
				Add((int)finding[0], finding[1]);
			if (warnings.Count != 0)
				Add(warningHeadingCode, name);
			foreach (object[] finding in warnings)
				Add((int)finding[0], finding[1]);
			errorCount += errors.Count;
			warningCount += warnings.Count;
			errors.Clear();
			warnings.Clear();
		}

		private static bool IsEmpty(string text)
		{
			return text == null || text.Length == 0;
		}

		/// <summary>Whether no more than one object of the list has the name (compared without regard to case).</summary>
		private static bool IsUnique(IEnumerable list, string name)
		{
			int count = 0;
			foreach (object item in list)
				if (string.Compare((string)item.GetType().GetProperty("Name").GetValue(item, null), name, true, CultureInfo.InvariantCulture) == 0)
					count++;
			return count < 2;
		}
	}

	/// <summary>
	/// The codes of the schema check messages: a code is the position of its text in
	/// Consts.VerificationMessages. The named codes are those of the lines that
	/// start each part of the report (Consts.MapSchemaKind).
	/// </summary>
	internal class CheckCodes
	{
		private CheckCodes() {}

		internal static readonly int[] MessageCodes = MakeCodes(72);

		/// <summary>"Verifying..."</summary>
		internal static readonly int VerifyingCode = 0;
		/// <summary>The first warning: codes from here on are warnings.</summary>
		internal static readonly int FirstWarningCode = 59;
		/// <summary>"Table: {0}"</summary>
		internal static readonly int TableHeadingCode = 1;
		/// <summary>"DataSet: {0}"</summary>
		internal static readonly int DataSetHeadingCode = 28;
		/// <summary>"Relation: {0}"</summary>
		internal static readonly int RelationHeadingCode = 43;
		/// <summary>"Connection: {0}"</summary>
		internal static readonly int ConnectionHeadingCode = 55;
		/// <summary>"Total {0} error(s), {1} warning(s)"</summary>
		internal static readonly int TotalsCode = 71;

		private static int[] MakeCodes(int count)
		{
			int[] codes = new int[count];
			for (int i = 0; i < count; i++)
				codes[i] = i;
			return codes;
		}
	}
}
