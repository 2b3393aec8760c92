using System;

namespace App.Data
{
	/// <summary>
	/// Thrown when an operation on the data of a table cannot be done; names the table, field
	/// and row concerned where known.
	/// </summary>
	public class InvalidDataOperationException : Exception
	{
		private C1DataTable table;
		private DataField field;
		private C1DataRow row;

		public InvalidDataOperationException(string message) : base(message) {}

		public InvalidDataOperationException(string message, C1DataTable table) : base(message)
		{
			this.table = table;
		}

		public InvalidDataOperationException(string message, C1DataTable table, DataField field, C1DataRow row) : base(message)
		{
			this.table = table;
			this.field = field;
			this.row = row;
		}

		public C1DataTable DataTable
		{
			get { return table; }
		}

		public DataField Field
		{
			get { return field; }
		}

		public C1DataRow Row
		{
			get { return row; }
		}
	}

	/// <summary>
	/// Thrown when adding, deleting or modifying rows is not allowed in a table.
	/// </summary>
	public class DisabledOperationException : InvalidDataOperationException
	{
		private OperationEnum operation;

		public DisabledOperationException(C1DataTable table, OperationEnum operation)
			: base(string.Format(ErrorMessages.OperationDisabled, operation), table)
		{
			this.operation = operation;
		}

		public OperationEnum Operation
		{
			get { return operation; }
		}
	}
}
