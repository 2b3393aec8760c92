using System;
using System.Collections;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// Checks the rows of a rowset against a set of constraints, at record level or at field level.
	/// </summary>
	internal class ConstraintChecker
	{
		private Rowset rowset;
		private Field field;
		private bool fieldLevel;
		private ArrayList constraints = new ArrayList();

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

		/// <summary>Compiles the constraints' expressions against the rowset's columns.</summary>
		internal void Prepare()
		{
			throw new NotImplementedException();
		}

		/// <summary>Checks that the expressions fit the rowset; throws SchemaException if not.</summary>
		internal void Validate()
		{
			throw new NotImplementedException();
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
	/// Evaluates an aggregate expression over the rows of a rowset (C1DataTable.Compute).
	/// </summary>
	internal class AggregateEvaluator
	{
		private AggregateExpression expression;
		private Rowset rowset;

		internal AggregateEvaluator(AggregateExpression expression, Rowset rowset)
		{
			this.expression = expression;
			this.rowset = rowset;
		}

		/// <summary>Prepares the evaluation.</summary>
		internal void UC()
		{
			throw new NotImplementedException();
		}

		/// <summary>Evaluates the expression over the rows the filter accepts (all rows when it is null).</summary>
		internal object UF(AggregateEvaluator filter)
		{
			throw new NotImplementedException();
		}
	}
}
