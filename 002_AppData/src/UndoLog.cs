using System;
using System.Collections;
using App.Data.InternalImpl;

namespace App.Data
{
	/// <summary>
	/// The undo entries of the changes made in a batch of a rowset session.
	/// </summary>
	internal class UndoLog
	{
		private ArrayList entries = new ArrayList();

		/// <summary>The number of entries.</summary>
		internal int dra
		{
			get { return entries.Count; }
		}

		/// <summary>Appends the entries of another log.</summary>
		internal void U0(UndoLog log)
		{
			entries.AddRange(log.entries);
		}

		/// <summary>Removes every entry.</summary>
		internal void U1()
		{
			entries.Clear();
		}
	}

	/// <summary>
	/// Applies the entries of an undo log to the rowsets of a session in one phase.
	/// </summary>
	internal class UndoAction
	{
		private RowsetSession session;
		private UndoLog log;
		private ActionPhase phase;

		internal UndoAction(RowsetSession session, UndoLog log, ActionPhase phase)
		{
			this.session = session;
			this.log = log;
			this.phase = phase;
		}

		/// <summary>Runs the action.</summary>
		internal void TG()
		{
			throw new NotImplementedException();
		}
	}
}
