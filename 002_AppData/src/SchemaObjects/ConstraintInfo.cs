using System;
using System.Collections;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// A constraint: a boolean expression the row must satisfy, checked only where the
	/// condition holds (an empty condition always holds), with the error text to show.
	/// </summary>
	public class ConstraintInfo
	{
		private string expression = "";
		private string condition = "";
		private string errorDescription = "";

		public string Expression
		{
			get { return expression; }
			set { expression = value; }
		}

		public string Condition
		{
			get { return condition; }
			set { condition = value; }
		}

		public string ErrorDescription
		{
			get { return errorDescription; }
			set { errorDescription = value; }
		}
	}

	/// <summary>The constraints of a field or table.</summary>
	public class ConstraintCollection : CollectionBase
	{
		public ConstraintInfo this[int index]
		{
			get { return (ConstraintInfo)List[index]; }
		}

		public int Add(ConstraintInfo constraint)
		{
			return List.Add(constraint);
		}
	}

	/// <summary>
	/// A calculated value: the expression whose value the field takes where the condition holds
	/// (an empty condition always holds); FireEvent says whether setting it raises the field
	/// change events.
	/// </summary>
	public class FieldCalculationInfo
	{
		private string expression = "";
		private string condition = "";
		private bool fireEvent;

		public string Expression
		{
			get { return expression; }
			set { expression = value; }
		}

		public string Condition
		{
			get { return condition; }
			set { condition = value; }
		}

		public bool FireEvent
		{
			get { return fireEvent; }
			set { fireEvent = value; }
		}
	}

	/// <summary>The calculations of a field.</summary>
	public class FieldCalculationCollection : CollectionBase
	{
		public FieldCalculationInfo this[int index]
		{
			get { return (FieldCalculationInfo)List[index]; }
		}

		public int Add(FieldCalculationInfo calculation)
		{
			return List.Add(calculation);
		}
	}
}
