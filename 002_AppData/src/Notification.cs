using System;

namespace App.Data
{
	/// <summary>
	/// A change told to the rowsets: run once on the rowset where it starts (Execute), then
	/// passed on to every rowset and item it reaches (Propagate) in the phases Prepare, Check
	/// and Perform.
	/// </summary>
	internal abstract class Notification
	{
		protected ActionPhase phase;

		protected Notification(ActionPhase phase)
		{
			this.phase = phase;
		}

		internal void Execute()
		{
			ExecuteWith(true, ActionFlags.None);
		}

		internal virtual void ExecuteWith(bool immediate, ActionFlags flags)
		{
			throw new NotImplementedException();
		}

		/// <summary>Tells the rowset and its item (null for the whole rowset) of the change to field (-1 for the whole row).</summary>
		internal virtual void Propagate(Rowset rowset, DataItem item, int field, ActionPhase phase, bool first, bool second)
		{
			throw new NotImplementedException();
		}

		/// <summary>The number of fields the change names; 0 when it concerns whole rows.</summary>
		internal virtual int FieldCount
		{
			get { return 0; }
		}

		/// <summary>The field at the index among the fields the change names.</summary>
		internal virtual FieldDefinition TO(int index)
		{
			throw new NotImplementedException();
		}

		/// <summary>Whether the change is passed on through the link.</summary>
		internal virtual bool TP(ChildRelation link)
		{
			throw new NotImplementedException();
		}
	}

	/// <summary>
	/// A notification about one item.
	/// </summary>
	internal abstract class DataItemHandle : Notification
	{
		protected DataItem item;

		protected DataItemHandle(DataItem item, ActionPhase phase) : base(phase)
		{
			this.item = item;
		}

		internal DataItem Item
		{
			get { return item; }
		}
	}

	/// <summary>
	/// A notification about one field of one item.
	/// </summary>
	internal abstract class FieldChangeEvent : DataItemHandle
	{
		protected int index;

		protected FieldChangeEvent(DataItem item, int index, ActionPhase phase) : base(item, phase)
		{
			this.index = index;
		}

		/// <summary>The position of the field in the item's rowset.</summary>
		internal int Index
		{
			get { return index; }
		}
	}
}
