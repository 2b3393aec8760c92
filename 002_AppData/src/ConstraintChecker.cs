using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.Runtime.CompilerServices;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// Checks the rows of a rowset against a set of constraints, at record level or at field level.
	/// A constraint is broken where its condition holds (an empty one always does) and its
	/// expression is false; a null result breaks nothing.
	/// </summary>
	internal class ConstraintChecker
	{
		private Rowset rowset;
		private Field field;
		private bool fieldLevel;
		private ArrayList constraints = new ArrayList();
		private AggregateEvaluator[] expressions;
		private AggregateEvaluator[] conditions;

		internal ConstraintChecker(Rowset rowset, Field field, bool fieldLevel)
		{
			this.rowset = rowset;
			this.field = field;
			this.fieldLevel = fieldLevel;
		}

		internal void AddConstraint(ConstraintInfo constraint)
		{
			constraints.Add(constraint);
		}

		/// <summary>Makes the evaluators of the constraints' expressions and conditions over the rowset's columns.</summary>
		internal void Prepare()
		{
			expressions = new AggregateEvaluator[constraints.Count];
			conditions = new AggregateEvaluator[constraints.Count];
			for (int i = 0; i < constraints.Count; i++)
			{
				ConstraintInfo constraint = (ConstraintInfo)constraints[i];
				expressions[i] = new AggregateEvaluator(new AggregateExpression(constraint.Expression, typeof(bool)), rowset);
				if (!ExpressionUtil.IsEmpty(constraint.Condition))
					conditions[i] = new AggregateEvaluator(new AggregateExpression(constraint.Condition, typeof(bool)), rowset);
			}
		}

		/// <summary>Checks that the expressions fit the rowset; throws SchemaException if not.</summary>
		internal void Validate()
		{
			for (int i = 0; i < constraints.Count; i++)
			{
				try
				{
					expressions[i].Prepare();
					if (conditions[i] != null)
						conditions[i].Prepare();
				}
				catch (Exception e)
				{
					throw new SchemaException(e.Message, rowset.Entity.Name, rowset.Entity.GetType());
				}
			}
		}

		/// <summary>
		/// The first constraint the item breaks, its field (when not -1) taking the value given;
		/// null when it breaks none.
		/// </summary>
		internal ConstraintInfo Check(DataItem item, int fieldNo, object value)
		{
			for (int i = 0; i < constraints.Count; i++)
			{
				if (conditions[i] != null && !IsTrue(conditions[i].Evaluate(item, fieldNo, value)))
					continue;
				object result = expressions[i].Evaluate(item, fieldNo, value);
				if (!ExpressionUtil.IsNull(result) && !IsTrue(result))
					return (ConstraintInfo)constraints[i];
			}
			return null;
		}

		/// <summary>Whether the text is the error text of one of the constraints.</summary>
		internal bool IsConstraintError(string text)
		{
			foreach (ConstraintInfo constraint in constraints)
			{
				if (ErrorText(constraint) == text)
					return true;
			}
			return false;
		}

		private static bool IsTrue(object value)
		{
			return !ExpressionUtil.IsNull(value) && Convert.ToBoolean(value, CultureInfo.InvariantCulture);
		}

		private static string ErrorText(ConstraintInfo constraint)
		{
			return ExpressionUtil.IsEmpty(constraint.ErrorDescription) ? constraint.Expression : constraint.ErrorDescription;
		}

		/// <summary>
		/// Checks the item against the record level constraints of its rowset: a broken one becomes
		/// the row's error text and throws; once they hold, an error text they left is cleared.
		/// </summary>
		internal static void CheckRecord(Rowset rowset, DataItem item)
		{
			// The rows the item stands on (a view row's table row) are checked first.
			foreach (ChildRelation link in rowset.ChildLinks)
			{
				DataItem source = link.FindSlaveItem(item.RowIndex);
				if (source != null)
					CheckRecord(link.ChildRowset, source);
			}
			ConstraintChecker checker = rowset.RecordConstraints;
			if (checker == null)
				return;
			ConstraintInfo broken = checker.Check(item, -1, null);
			if (broken != null)
			{
				item.RowError = ErrorText(broken);
				throw new InvalidDataOperationException(ErrorText(broken), rowset.DataTable, null, item.UserRow);
			}
			ClearRecordError(rowset, item);
		}

		/// <summary>Clears the row's error text where a record level constraint left it.</summary>
		internal static void ClearRecordError(Rowset rowset, DataItem item)
		{
			if (rowset.RecordConstraints != null && rowset.RecordConstraints.IsConstraintError(item.StorageRow.RowError))
				item.RowError = "";
		}

		/// <summary>
		/// Checks the value about to be set in a field against the field level constraints: a
		/// broken one becomes the field's error text and throws.
		/// </summary>
		internal static void CheckField(Rowset rowset, DataItem item, int fieldNo, object value)
		{
			ConstraintInfo broken = BrokenField(rowset, item, fieldNo, value);
			if (broken == null)
				return;
			item.SetFieldErrorText(fieldNo, ErrorText(broken));
			throw new InvalidDataOperationException(ErrorText(broken), rowset.DataTable, rowset.Columns[fieldNo].Field, item.UserRow);
		}

		/// <summary>
		/// The first field level constraint the value breaks: the rowset's, the field's own, then
		/// those of the rowset whose field a linked field shows; null for none.
		/// </summary>
		private static ConstraintInfo BrokenField(Rowset rowset, DataItem item, int fieldNo, object value)
		{
			// The rowset has its checkers only while the data set enables constraints.
			if (rowset.FieldConstraints == null)
				return null;
			FieldDefinition column = rowset.Columns[fieldNo];
			ConstraintInfo broken = rowset.FieldConstraints.Check(item, fieldNo, value);
			ConstraintChecker own = FieldCalculator.For(rowset).FieldChecker(column);
			if (broken == null && own != null)
				broken = own.Check(item, fieldNo, value);
			ChildRelationInfo linked = column as ChildRelationInfo;
			if (broken == null && linked != null)
			{
				DataItem source = linked.Link.FindSlaveItem(item.RowIndex);
				if (source != null)
					broken = BrokenField(linked.SourceRowset, source, linked.SourceColumn.No, value);
			}
			return broken;
		}
	}

	/// <summary>
	/// The calculated fields of a rowset (each field's Calculations: the first whose condition
	/// holds gives the field its value) and the checkers of the fields' own constraints.
	/// </summary>
	internal class FieldCalculator
	{
		private static ConditionalWeakTable<Rowset, FieldCalculator> calculators = new ConditionalWeakTable<Rowset, FieldCalculator>();

		private Rowset rowset;
		private ArrayList calculations = new ArrayList();
		private Hashtable fieldCheckers = new Hashtable();
		private bool busy;

		private class Calculation
		{
			internal int Field;
			internal AggregateEvaluator Expression;
			internal AggregateEvaluator Condition;
			internal bool FireEvent;
		}

		private FieldCalculator(Rowset rowset)
		{
			this.rowset = rowset;
			foreach (FieldDefinition column in rowset.Columns)
			{
				Field field = column.SchemaField;
				if (field == null)
					continue;
				foreach (FieldCalculationInfo info in field.Calculations)
				{
					if (ExpressionUtil.IsEmpty(info.Expression))
						continue;
					Calculation calculation = new Calculation();
					calculation.Field = column.No;
					calculation.Expression = new AggregateEvaluator(new AggregateExpression(info.Expression, column.DataType), rowset);
					if (!ExpressionUtil.IsEmpty(info.Condition))
						calculation.Condition = new AggregateEvaluator(new AggregateExpression(info.Condition, typeof(bool)), rowset);
					calculation.FireEvent = info.FireEvent;
					calculations.Add(calculation);
				}
				if (field.Constraints.Count != 0)
				{
					ConstraintChecker checker = new ConstraintChecker(rowset, field, true);
					foreach (ConstraintInfo constraint in field.Constraints)
						checker.AddConstraint(constraint);
					checker.Prepare();
					fieldCheckers[column] = checker;
				}
			}
		}

		internal static FieldCalculator For(Rowset rowset)
		{
			return calculators.GetValue(rowset, delegate(Rowset r) { return new FieldCalculator(r); });
		}

		/// <summary>The checker of the field's own constraints, or null.</summary>
		internal ConstraintChecker FieldChecker(FieldDefinition column)
		{
			return (ConstraintChecker)fieldCheckers[column];
		}

		/// <summary>Gives a fetched item its calculated values, as part of what was fetched.</summary>
		internal void Fetched(DataItem item)
		{
			if (calculations.Count == 0)
				return;
			Recalculate(item, -1);
			item.StorageRow.AcceptChanges();
		}

		/// <summary>
		/// Gives the calculated fields of the item, other than the field just set, their values,
		/// again until none changes (a calculation may read another).
		/// </summary>
		internal void Recalculate(DataItem item, int changedField)
		{
			if (busy || calculations.Count == 0)
				return;
			busy = true;
			try
			{
				bool changed = true;
				for (int pass = 0; changed && pass <= calculations.Count; pass++)
				{
					changed = false;
					Hashtable done = new Hashtable();
					foreach (Calculation calculation in calculations)
					{
						if (calculation.Field == changedField || done.Contains(calculation.Field))
							continue;
						if (calculation.Condition != null && !true.Equals(calculation.Condition.Evaluate(item, -1, null)))
							continue;
						done[calculation.Field] = true;
						if (SetCalculated(item, calculation))
							changed = true;
					}
				}
			}
			finally
			{
				busy = false;
			}
		}

		private bool SetCalculated(DataItem item, Calculation calculation)
		{
			FieldDefinition column = rowset.Columns[calculation.Field];
			object value = calculation.Expression.Evaluate(item, -1, null);
			ExpressionUtil.CheckType(ref value, column.DataType, rowset.Culture);
			object oldValue = item.GetFieldValue(calculation.Field, false, DataRowVersionEnum.Default, true);
			if (object.Equals(oldValue, value) || (ExpressionUtil.IsNull(oldValue) && ExpressionUtil.IsNull(value)))
				return false;
			if (calculation.FireEvent)
			{
				item.OnPreFieldChanged(calculation.Field, ref value);
				SetValue(item, column, value, oldValue);
				item.OnPostFieldChanged(calculation.Field, value, oldValue);
			}
			else
				SetValue(item, column, value, oldValue);
			return true;
		}

		private static void SetValue(DataItem item, FieldDefinition column, object value, object oldValue)
		{
			Notification.RecordUndo(item, column.No, oldValue);
			column.SetValue(item, value);
			item.TrackChangedColumn(column.No);
		}
	}

	/// <summary>
	/// An expression over the fields of a rowset, such as "Sum(Freight)" or "Country = 'UK'",
	/// with the type of its result.
	/// </summary>
	internal class AggregateExpression
	{
		private string expression;
		private Type type;

		internal AggregateExpression(string expression, Type type)
		{
			this.expression = expression;
			this.type = type;
		}

		internal string Expression
		{
			get { return expression; }
		}

		internal Type Type
		{
			get { return type; }
		}
	}

	/// <summary>
	/// Evaluates an expression over the rows of a rowset (C1DataTable.Compute) or over one row
	/// (constraints and calculated fields). System.Data's expressions do the evaluating, in a
	/// table with the rowset's columns and the expression as a computed column.
	/// </summary>
	internal class AggregateEvaluator
	{
		private const string ResultColumn = "_C1Data_Expression";

		private AggregateExpression expression;
		private Rowset rowset;
		private System.Data.DataTable table;

		internal AggregateEvaluator(AggregateExpression expression, Rowset rowset)
		{
			this.expression = expression;
			this.rowset = rowset;
		}

		/// <summary>Prepares the evaluation: compiles the expression; throws if it does not fit the rowset.</summary>
		internal void Prepare()
		{
			if (table != null)
				return;
			System.Data.DataTable prepared = new System.Data.DataTable();
			prepared.Locale = rowset.Culture == null ? CultureInfo.InvariantCulture : rowset.Culture;
			prepared.CaseSensitive = rowset.CaseSensitive;
			foreach (FieldDefinition field in rowset.Columns)
				prepared.Columns.Add(field.Name, field.DataType == null ? typeof(object) : field.DataType);
			Type type = expression.Type == null ? typeof(object) : expression.Type;
			prepared.Columns.Add(ResultColumn, type, expression.Expression);
			table = prepared;
		}

		/// <summary>Evaluates the expression over the rows the filter accepts (all rows when it is null).</summary>
		internal object Compute(AggregateEvaluator filter)
		{
			Prepare();
			System.Data.DataTable rows = table.Clone();
			rows.Columns.Remove(ResultColumn);
			foreach (DataItem item in rowset.Items)
			{
				if (item.EditState != DataRowStateEnum.Deleted)
					rows.Rows.Add(Values(item, -1, null));
			}
			object result = rows.Compute(expression.Expression, filter == null ? null : filter.expression.Expression);
			if (expression.Type != null && !ExpressionUtil.IsNull(result))
				ExpressionUtil.CheckType(ref result, expression.Type, table.Locale);
			return result;
		}

		/// <summary>The value of the expression in the item, its field (when not -1) taking the value given.</summary>
		internal object Evaluate(DataItem item, int fieldNo, object value)
		{
			Prepare();
			try
			{
				DataRow row = table.Rows.Add(Values(item, fieldNo, value));
				return row[ResultColumn];
			}
			finally
			{
				table.Rows.Clear();
			}
		}

		/// <summary>The item's values as they stand in its edit.</summary>
		private object[] Values(DataItem item, int fieldNo, object value)
		{
			object[] values = new object[rowset.Columns.Count];
			for (int i = 0; i < values.Length; i++)
			{
				object v = i == fieldNo ? value : item.GetFieldValue(i, false, DataRowVersionEnum.Default, true);
				values[i] = v == null ? DBNull.Value : v;
			}
			return values;
		}
	}
}
