using System;
using System.ComponentModel;
using System.Data;

namespace App.Data
{
	/// <summary>Starts the edit of an item.</summary>
	internal class BeginEditAction : DataItemHandle
	{
		internal BeginEditAction(DataItem item, ActionPhase phase) : base(item, phase) {}

		internal override void Propagate(Rowset rowset, DataItem target, int field, ActionPhase phase, bool first, bool second)
		{
			if (target == null)
				return;
			if (phase == ActionPhase.Prepare)
				target.OnPreBeginEdit();
			else if (phase == ActionPhase.Perform)
			{
				target.PrepareAddNew();
				target.OnPostBeginEdit();
			}
		}
	}

	/// <summary>Ends the edit of an item and commits it, once its record level constraints hold.</summary>
	internal class EndEditAction : DataItemHandle
	{
		internal EndEditAction(DataItem item, ActionPhase phase) : base(item, phase) {}

		internal override void Propagate(Rowset rowset, DataItem target, int field, ActionPhase phase, bool first, bool second)
		{
			if (target == null)
				return;
			if (phase == ActionPhase.Prepare)
				target.OnPreEndEdit(target.IsModified);
			else if (phase == ActionPhase.Check)
				ConstraintChecker.CheckRecord(rowset, target);
			else if (phase == ActionPhase.Perform)
			{
				bool modified = target.IsModified;
				target.AcceptEdits(item.Rowset, item, null);
				target.OnPostEndEdit(modified);
			}
		}
	}

	/// <summary>Cancels the edit of an item and restores its values.</summary>
	internal class CancelEditAction : DataItemHandle
	{
		internal CancelEditAction(DataItem item, ActionPhase phase) : base(item, phase) {}

		internal override void Propagate(Rowset rowset, DataItem target, int field, ActionPhase phase, bool first, bool second)
		{
			if (target == null)
				return;
			if (phase == ActionPhase.Prepare)
				target.OnPreCancelEdit();
			else if (phase == ActionPhase.Perform)
			{
				target.CancelPendingEdit(item.Rowset, item, null);
				// The values a record level constraint refused are gone, and its error with them.
				ConstraintChecker.ClearRecordError(rowset, target);
				target.OnPostCancelEdit();
			}
		}
	}

	/// <summary>Marks an item modified before its first change.</summary>
	internal class RequestModificationAction : DataItemHandle
	{
		internal RequestModificationAction(DataItem item, ActionPhase phase) : base(item, phase) {}

		internal override void Propagate(Rowset rowset, DataItem target, int field, ActionPhase phase, bool first, bool second)
		{
			if (target == null)
				return;
			if (phase == ActionPhase.Prepare)
				target.OnPreFirstChange();
			else if (phase == ActionPhase.Perform)
			{
				target.MarkChildrenEditing();
				target.OnPostFirstChange();
			}
		}
	}

	/// <summary>Calculates the calculated fields of an item again, or of every item of a rowset.</summary>
	internal class ValidateAction : DataItemHandle
	{
		private Rowset rowset;

		internal ValidateAction(DataItem item, ActionPhase phase) : base(item, phase) {}

		internal ValidateAction(Rowset rowset, ActionPhase phase) : base(null, phase)
		{
			this.rowset = rowset;
		}

		internal override Rowset Origin
		{
			get { return item == null ? rowset : item.Rowset; }
		}

		internal override void Propagate(Rowset target, DataItem targetItem, int field, ActionPhase phase, bool first, bool second)
		{
			if (phase != ActionPhase.Perform)
				return;
			FieldCalculator calculator = FieldCalculator.For(target);
			if (targetItem != null)
			{
				calculator.Recalculate(targetItem, -1);
				target.RaiseListChanged(ListChangedType.ItemChanged, targetItem.RowIndex, ChangeSource.Row, Origin, item, null, null);
				return;
			}
			foreach (DataItem each in target.Items)
				calculator.Recalculate(each, -1);
			target.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
		}
	}

	/// <summary>Tells a new item that it has been added, and gives it its calculated values.</summary>
	internal class AddNewAction : DataItemHandle
	{
		internal AddNewAction(DataItem item, ActionPhase phase) : base(item, phase) {}

		internal override void Propagate(Rowset rowset, DataItem target, int field, ActionPhase phase, bool first, bool second)
		{
			if (target == null || phase != ActionPhase.Perform)
				return;
			FieldCalculator.For(rowset).Recalculate(target, -1);
			target.OnPostAddNew(null);
		}
	}

	/// <summary>
	/// Sets the value of one field of an item: the first change starts the edit, the field level
	/// constraints are checked, then the value is stored and the calculated fields follow it.
	/// </summary>
	internal class SetValueAction : FieldChangeEvent
	{
		private object value;
		// The value each item reached had before the change: read before any rowset takes the new one.
		private System.Collections.Hashtable oldValues = new System.Collections.Hashtable();

		internal SetValueAction(DataItem item, int index, object value, ActionPhase phase) : base(item, index, phase)
		{
			this.value = value;
		}

		internal override void Propagate(Rowset rowset, DataItem target, int field, ActionPhase phase, bool first, bool second)
		{
			if (target == null || field == -1)
				return;
			FieldDefinition column = rowset.Columns[field];
			if (phase == ActionPhase.Prepare)
			{
				if (target == item)
					((IC1EditableObject)target).RequestModification();
				oldValues[target] = target.GetFieldValue(field, false, DataRowVersionEnum.Default, true);
				target.OnPreFieldChanged(field, ref value);
			}
			else if (phase == ActionPhase.Check)
				ConstraintChecker.CheckField(rowset, target, field, value);
			else if (phase == ActionPhase.Perform)
			{
				object oldValue = oldValues.ContainsKey(target) ? oldValues[target] : target.GetFieldValue(field, false, DataRowVersionEnum.Default, true);
				// A linked column shows the value of the rowset the change reaches through its link.
				if (!(column is ChildRelationInfo))
				{
					RecordUndo(target, field, oldValue);
					column.SetValue(target, value);
				}
				target.TrackChangedColumn(field);
				FieldCalculator.For(rowset).Recalculate(target, field);
				target.OnPostFieldChanged(field, value, oldValue);
				RaiseChanged(rowset, target, column);
				target.TryCommitNew();
			}
		}
	}

	/// <summary>
	/// Ends the adding of a new item: the item enters its table. With commit the item commits
	/// on its own once its values are complete, and its edit stays open; without, the add ends
	/// with the edit (EndEdit), which is accepted too.
	/// </summary>
	internal class ChildNotification : DataItemHandle
	{
		private bool commit;

		internal ChildNotification(DataItem item, ActionPhase phase, bool commit) : base(item, phase)
		{
			this.commit = commit;
		}

		internal override void Propagate(Rowset rowset, DataItem target, int field, ActionPhase phase, bool first, bool second)
		{
			if (target == null)
				return;
			if (phase == ActionPhase.Prepare)
				target.OnPreEndAddNew();
			else if (phase == ActionPhase.Check && !commit)
				ConstraintChecker.CheckRecord(rowset, target);
			else if (phase == ActionPhase.Perform)
			{
				if (target == item && item.IsAddingNew)
				{
					rowset.CommitRow(target.RowIndex);
					if (!commit)
						target.AcceptEdits(rowset, item, null);
				}
				target.OnPostEndAddNew();
				RaiseChanged(rowset, target, null);
			}
		}
	}

	/// <summary>Adds a new item to the rowset, after telling its sources and logic that a row is about to be added.</summary>
	internal class ParentNotification : Notification
	{
		private Rowset rowset;
		private DataItem item;

		internal ParentNotification(Rowset rowset, ActionPhase phase) : base(phase)
		{
			this.rowset = rowset;
		}

		internal override Rowset Origin
		{
			get { return rowset; }
		}

		internal void Run(bool immediate, ActionFlags flags)
		{
			ExecuteWith(immediate, flags);
		}

		internal override void Propagate(Rowset target, DataItem targetItem, int field, ActionPhase phase, bool first, bool second)
		{
			if (target != rowset || item != null || phase != ActionPhase.Perform)
				return;
			rowset.RefreshView();
			item = rowset.AddNewItem();
			RecordUndo(item, -1, null);
			item.NotifyAddNew();
		}

		/// <summary>The item added by Run, or null.</summary>
		internal DataItem Item
		{
			get { return item; }
		}
	}
}
