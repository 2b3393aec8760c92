using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using App.Data.InternalImpl;

namespace App.Data
{
	/// <summary>
	/// The undo entries of the changes made in a batch of a rowset session: for each value a
	/// change replaced, the item, the field and the value it had; for each row added, the item
	/// with the field -1; for each row deleted, the item with the field -2 and its values if they
	/// had been changed.
	/// </summary>
	internal class UndoLog
	{
		private ArrayList entries = new ArrayList();

		internal class Entry
		{
			internal DataItem Item;
			internal int Field;
			internal object Value;
		}

		/// <summary>The number of entries.</summary>
		internal int Count
		{
			get { return entries.Count; }
		}

		internal ArrayList Entries
		{
			get { return entries; }
		}

		/// <summary>Records the value the field of the item had before a change (field -1: the item was added; -2: deleted).</summary>
		internal void Add(DataItem item, int field, object value)
		{
			Entry entry = new Entry();
			entry.Item = item;
			entry.Field = field;
			entry.Value = value;
			entries.Add(entry);
		}

		/// <summary>Appends the entries of another log.</summary>
		internal void Append(UndoLog log)
		{
			entries.AddRange(log.entries);
		}

		/// <summary>Removes every entry.</summary>
		internal void Clear()
		{
			entries.Clear();
		}
	}

	/// <summary>
	/// Applies the entries of an undo log, taken when the action is made, to the rowsets of a
	/// session. In the Commit phase (the end of a batch) the edits of the items the batch changed
	/// are ended, and if one of them fails the whole batch is undone; in any other phase the
	/// entries are undone at once.
	/// </summary>
	internal class UndoAction
	{
		private RowsetSession session;
		private ArrayList entries;
		private ActionPhase phase;

		internal UndoAction(RowsetSession session, UndoLog log, ActionPhase phase)
		{
			this.session = session;
			this.entries = new ArrayList(log.Entries);
			this.phase = phase;
		}

		/// <summary>Runs the action.</summary>
		internal void Run()
		{
			if (phase != ActionPhase.Commit)
			{
				Undo();
				return;
			}
			try
			{
				foreach (DataItem item in Items())
				{
					if (item.StorageRow.HasVersion(DataRowVersion.Proposed))
					{
						if (item.IsAddingNew)
							new ChildNotification(item, ActionPhase.Commit, false).Execute();
						else
							new EndEditAction(item, ActionPhase.Commit).Execute();
					}
				}
			}
			catch (Exception e)
			{
				Undo();
				C1DataSet dataSet = session.DataSet;
				if (dataSet != null)
					dataSet.NotifyEvent(DataSetEventStatusEnum.ErrorsOccured, e);
			}
		}

		/// <summary>The items the entries name that are still in their rowsets, each once.</summary>
		private ArrayList Items()
		{
			ArrayList items = new ArrayList();
			foreach (UndoLog.Entry entry in entries)
			{
				if (items.IndexOf(entry.Item) == -1 && entry.Item.Rowset.Items.IndexOf(entry.Item) != -1)
					items.Add(entry.Item);
			}
			return items;
		}

		/// <summary>Gives every field back its value, takes added rows away and brings deleted ones back, latest change first.</summary>
		private void Undo()
		{
			ArrayList items = Items();
			ArrayList added = new ArrayList();
			foreach (UndoLog.Entry entry in entries)
			{
				if (entry.Field == -1)
					added.Add(entry.Item);
			}
			for (int i = entries.Count - 1; i >= 0; i--)
			{
				UndoLog.Entry entry = (UndoLog.Entry)entries[i];
				if (entry.Field == -2 && entry.Item.StorageRow.RowState == DataRowState.Deleted)
				{
					entry.Item.Rowset.RestoreRow(entry.Item, (object[])entry.Value);
					items.Add(entry.Item);
				}
				if (items.IndexOf(entry.Item) == -1 || entry.Item.EditState == DataRowStateEnum.Deleted)
					continue;
				// An added row goes with its values.
				if (entry.Field == -1)
				{
					entry.Item.RejectChanges();
					items.Remove(entry.Item);
				}
				else if (entry.Field != -2 && added.IndexOf(entry.Item) == -1)
					entry.Item.Rowset.Columns[entry.Field].SetValue(entry.Item, entry.Value);
			}
			foreach (DataItem item in items)
				item.Rowset.RaiseListChanged(ListChangedType.ItemChanged, item.RowIndex, ChangeSource.Row, item.Rowset, item, null, null);
		}
	}
}
