using System;

namespace App.Data
{
	/// <summary>Starts the edit of an item.</summary>
	internal class BeginEditAction : DataItemHandle
	{
		internal BeginEditAction(DataItem item, ActionPhase phase) : base(item, phase) {}
	}

	/// <summary>Ends the edit of an item and commits it.</summary>
	internal class EndEditAction : DataItemHandle
	{
		internal EndEditAction(DataItem item, ActionPhase phase) : base(item, phase) {}
	}

	/// <summary>Cancels the edit of an item and restores its values.</summary>
	internal class CancelEditAction : DataItemHandle
	{
		internal CancelEditAction(DataItem item, ActionPhase phase) : base(item, phase) {}
	}

	/// <summary>Asks whether an item may be modified before a change.</summary>
	internal class RequestModificationAction : DataItemHandle
	{
		internal RequestModificationAction(DataItem item, ActionPhase phase) : base(item, phase) {}
	}

	/// <summary>Checks an item, or every item of a rowset, against its constraints.</summary>
	internal class ValidateAction : DataItemHandle
	{
		private Rowset rowset;

		internal ValidateAction(DataItem item, ActionPhase phase) : base(item, phase) {}

		internal ValidateAction(Rowset rowset, ActionPhase phase) : base(null, phase)
		{
			this.rowset = rowset;
		}
	}

	/// <summary>Adds a new item.</summary>
	internal class AddNewAction : DataItemHandle
	{
		internal AddNewAction(DataItem item, ActionPhase phase) : base(item, phase) {}
	}

	/// <summary>Sets the value of one field of an item.</summary>
	internal class SetValueAction : FieldChangeEvent
	{
		private object value;

		internal SetValueAction(DataItem item, int index, object value, ActionPhase phase) : base(item, index, phase)
		{
			this.value = value;
		}
	}

	/// <summary>Tells the rows that depend on an item of its change; commit says whether the item is being committed.</summary>
	internal class ChildNotification : DataItemHandle
	{
		private bool commit;

		internal ChildNotification(DataItem item, ActionPhase phase, bool commit) : base(item, phase)
		{
			this.commit = commit;
		}
	}

	/// <summary>Finds, through the rowset's parent links, the item a new row is added under.</summary>
	internal class ParentNotification : Notification
	{
		private Rowset rowset;
		private DataItem item;

		internal ParentNotification(Rowset rowset, ActionPhase phase) : base(phase)
		{
			this.rowset = rowset;
		}

		internal void Run(bool immediate, ActionFlags flags)
		{
			throw new NotImplementedException();
		}

		/// <summary>The item found by Run, or null.</summary>
		internal DataItem Item
		{
			get { return item; }
		}
	}
}
