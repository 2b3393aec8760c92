using System;
using System.Collections;
using System.ComponentModel;
using App.Data.InternalImpl;

namespace App.Data
{
	/// <summary>
	/// A change told to the rowsets: run once on the rowset where it starts (Execute), which
	/// passes it on (ReportChanges) to every rowset and item it reaches (Propagate) in the phases
	/// Prepare, Check and Perform. The outermost change of a thread holds a RowEventSink: list
	/// change notices wait in it until the change ends, and the values the change replaced are
	/// kept in its undo log, so a change that fails is undone whole and a batch keeps them.
	/// </summary>
	internal abstract class Notification
	{
		/// <summary>Changes executed as deferred while another runs on the thread; run when the outermost ends.</summary>
		[ThreadStatic]
		private static ArrayList deferred;

		protected ActionPhase phase;

		protected Notification(ActionPhase phase)
		{
			this.phase = phase;
		}

		/// <summary>The rowset where the change starts.</summary>
		internal abstract Rowset Origin { get; }

		internal void Execute()
		{
			ExecuteWith(true, ActionFlags.None);
		}

		/// <summary>
		/// Runs the change. A deferred change that is not immediate waits while another change
		/// runs on the thread.
		/// </summary>
		internal virtual void ExecuteWith(bool immediate, ActionFlags flags)
		{
			Rowset origin = Origin;
			RowsetSession session = origin.Session;
			RowEventSink sink = session.GetCurrentThreadContext();
			if (sink != null && !immediate && (flags & ActionFlags.Deferred) != 0)
			{
				if (deferred == null)
					deferred = new ArrayList();
				deferred.Add(this);
				return;
			}

			bool outermost = sink == null;
			if (outermost)
			{
				sink = new RowEventSink();
				session.RegisterThreadContext(sink);
			}
			session.Lock();
			session.PushState(flags);
			bool done = false;
			try
			{
				origin.ReportChanges(this);
				while (outermost && deferred != null && deferred.Count != 0)
				{
					Notification next = (Notification)deferred[0];
					deferred.RemoveAt(0);
					next.ExecuteWith(true, ActionFlags.Deferred);
				}
				done = true;
			}
			finally
			{
				session.PopState();
				if (outermost)
				{
					if (!done && deferred != null)
						deferred.Clear();
					session.UnregisterThreadContext(sink);
					Finish(session, sink, done);
				}
				session.Unlock();
			}
		}

		/// <summary>
		/// Ends the outermost change: undoes it if it failed, hands its undo entries to a running
		/// batch, and raises the list change notices that waited.
		/// </summary>
		private static void Finish(RowsetSession session, RowEventSink sink, bool done)
		{
			if (sink.UndoLog != null && sink.UndoLog.Count != 0)
			{
				if (!done)
					new UndoAction(session, sink.UndoLog, ActionPhase.All).Run();
				else if (session.IsBatching)
					session.RecordUndo(sink.UndoLog);
			}
			ArrayList raised = new ArrayList();
			while (sink.Queue.Count != 0)
				Raise((ChangeRequest)sink.Queue.Dequeue(), raised);
			foreach (Rowset rowset in session.Rowsets)
				rowset.EndPendingEdit();
		}

		/// <summary>
		/// Raises a notice that waited, once for each list, item and kind, and passes it on to the
		/// rowsets that refer to the rows of its rowset (their edit links).
		/// </summary>
		private static void Raise(ChangeRequest request, ArrayList raised)
		{
			foreach (ChangeRequest done in raised)
			{
				if (done.Rowset == request.Rowset && done.Item == request.Item && done.Type == request.Type)
					return;
			}
			raised.Add(request);
			int index = request.Item == null ? -1 : request.Rowset.Items.IndexOf(request.Item);
			// A notice about an item that has left the list since tells the list to reload.
			ListChangedType type = request.Item != null && index == -1 ? ListChangedType.Reset : request.Type;
			request.Rowset.RaiseListChangedCore(type, index, request.Source, request.OriginRowset, request.OriginItem, request.Field, request.Relation, false);
			foreach (ChildRelation link in request.Rowset.EditLinks)
			{
				ChangeRequest translated = link.TranslateChange(request);
				if (translated != null)
					Raise(translated, raised);
			}
		}

		/// <summary>Keeps the value a field of the item had before the running change or batch replaced it.</summary>
		internal static void RecordUndo(DataItem item, int field, object oldValue)
		{
			RowsetSession session = item.Rowset.Session;
			RowEventSink sink = session.GetCurrentThreadContext();
			if (sink == null)
			{
				// A delete runs outside the change pipeline: a running batch keeps it at once.
				if (session.IsBatching)
				{
					UndoLog log = new UndoLog();
					log.Add(item, field, oldValue);
					session.RecordUndo(log);
				}
				return;
			}
			if (sink.UndoLog == null)
				sink.UndoLog = new UndoLog();
			sink.UndoLog.Add(item, field, oldValue);
		}

		/// <summary>Tells the rowset and its item (null for the whole rowset) of the change to field (-1 for the whole row).</summary>
		internal virtual void Propagate(Rowset rowset, DataItem item, int field, ActionPhase phase, bool first, bool second)
		{
		}

		/// <summary>The number of fields the change names; 0 when it concerns whole rows.</summary>
		internal virtual int FieldCount
		{
			get { return 0; }
		}

		/// <summary>The field at the index among the fields the change names.</summary>
		internal virtual FieldDefinition GetField(int index)
		{
			throw new ArgumentOutOfRangeException("index");
		}

		/// <summary>Whether the change is passed on through the link.</summary>
		internal virtual bool PassesThrough(ChildRelation link)
		{
			return link.IsTopLevelFor(this);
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

		internal override Rowset Origin
		{
			get { return item.Rowset; }
		}

		/// <summary>Tells the bound lists of the rowset that the item has changed.</summary>
		protected void RaiseChanged(Rowset rowset, DataItem changed, FieldDefinition field)
		{
			rowset.RaiseListChanged(ListChangedType.ItemChanged, changed.RowIndex, ChangeSource.Row, item.Rowset, item, field, null);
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

		internal override int FieldCount
		{
			get { return 1; }
		}

		internal override FieldDefinition GetField(int k)
		{
			if (k != 0)
				throw new ArgumentOutOfRangeException("k");
			return item.Rowset.Columns[index];
		}
	}
}
