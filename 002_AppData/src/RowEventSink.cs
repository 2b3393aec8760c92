using System;
using System.Collections;
using System.ComponentModel;
using System.Threading;

namespace App.Data
{
	/// <summary>
	/// The event state of one thread inside a rowset session: the list change notices queued
	/// while a change runs, the rowsets whose notices are held back, the thread's action flags
	/// (Flags) and the undo entries of its current change (UndoLog).
	/// </summary>
	internal class RowEventSink
	{
		/// <summary>The thread this sink belongs to.</summary>
		internal Thread OwnerThread = Thread.CurrentThread;
		/// <summary>The undo entries recorded by the thread's current change, or null.</summary>
		internal UndoLog UndoLog;
		/// <summary>The action flags of the thread.</summary>
		internal ActionFlags Flags = ActionFlags.None;
		private Queue queue = new Queue();
		private Stack suspended = new Stack();
		private ArrayList deletedIn = new ArrayList();

		/// <summary>The list change notices (ChangeRequest) waiting to be raised.</summary>
		internal Queue Queue
		{
			get { return queue; }
		}

		/// <summary>Holds back the notices of the rowset until the matching Resume.</summary>
		internal void Suspend(Rowset rowset)
		{
			suspended.Push(rowset);
		}

		internal void Resume()
		{
			suspended.Pop();
		}

		/// <summary>
		/// Ends the hold taken for a removal that came from the source rowset. Once no rowset is
		/// held, the rows that the removal deleted in other rowsets (as the data relations
		/// cascade) leave those rowsets and the rowsets that refer to them, and their lists reload.
		/// </summary>
		internal void ResumeFor(Rowset source)
		{
			suspended.Pop();
			if (suspended.Count != 0)
				return;
			ArrayList rowsets = deletedIn;
			deletedIn = new ArrayList();
			foreach (Rowset rowset in rowsets)
			{
				new DeletedRowsRemover(rowset, source, true).RemoveDeleted();
				rowset.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.Related, source, null, null, null);
			}
		}

		/// <summary>
		/// Records that a row of the rowset was deleted while the thread's change runs; a row the
		/// held rowset deletes itself is its own to remove.
		/// </summary>
		internal void NotifyRowDeleted(Rowset rowset)
		{
			if (!suspended.Contains(rowset) && !deletedIn.Contains(rowset))
				deletedIn.Add(rowset);
		}
	}

	/// <summary>
	/// A list change notice waiting in a RowEventSink: raised on Rowset for Item, coming from
	/// Source, of Type, caused in OriginRowset on OriginItem, Field, through the link Relation.
	/// </summary>
	internal class ChangeRequest
	{
		internal Rowset Rowset;
		internal DataItem Item;
		internal ChangeSource Source;
		internal ListChangedType Type;
		internal Rowset OriginRowset;
		internal DataItem OriginItem;
		internal FieldDefinition Field;
		internal ChildRelation Relation;

		internal ChangeRequest(Rowset rowset, DataItem item, ChangeSource source, ListChangedType type,
			Rowset originRowset, DataItem originItem, FieldDefinition field, ChildRelation relation)
		{
			Rowset = rowset;
			Item = item;
			Source = source;
			Type = type;
			OriginRowset = originRowset;
			OriginItem = originItem;
			Field = field;
			Relation = relation;
		}
	}
}
