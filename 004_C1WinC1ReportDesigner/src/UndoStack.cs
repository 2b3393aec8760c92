using System;
using System.Collections;
using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// Linear history of report snapshots. _ptr is the last state that can be restored; entries
	/// after it are redo.
	/// </summary>
	public class UndoStack
	{
		/// <summary>
		/// At most 12 snapshots are kept; the oldest is dropped first.
		/// </summary>
		const int		MAX_STACK_SIZE = 12;

		C1ReportDesigner	_owner;
		ArrayList	_undo;
		int			_ptr;
		bool		_redoing;
		bool		_enabled;


		#region ctor and construction

		internal UndoStack(C1ReportDesigner owner)
		{
			_owner = owner;
			_undo = new ArrayList();
			_ptr = -1;
			_redoing = false;
			_enabled = true;
		}

		#endregion


		#region public API

		public bool CanUndo
		{
			get
			{
				if (!_enabled)
					return false;
				if (_owner.Report == null || _undo.Count < 1)
					return false;
				return _ptr >= 0;
			}
		}

		public bool CanRedo
		{
			get
			{
				if (!_enabled)
					return false;
				if (_owner.Report == null || _undo.Count < 1)
					return false;
				return _ptr < _undo.Count - 1;
			}
		}

		public bool Enabled
		{
			get { return _enabled; }
			set
			{
				if (value != _enabled)
				{
					_enabled = value;
					// Turning undo on or off drops all history.
					this.Clear();
				}
			}
		}

		public void Clear()
		{
			_undo.Clear();
			_ptr = -1;
			_redoing = false;
		}

		public bool Undo()
		{
			if (!_enabled)
				return false;

			// we are going to perform the undo, but first save the current state in case user wants to undo the undo
			if (_ptr == _undo.Count - 1)
			{
				this.SaveState();
				_ptr--;
			}

			// if this is first undo after a redo, skip what we just restored
			if (_redoing)
				_ptr--;
			_redoing = false;

			// make sure we can do the undo
			if (!this.CanUndo)
				return false;

			// perform the undo and adjust pointer for next time
			bool ret = RestoreState(_ptr);
			_ptr--;
			return ret;
		}

		public bool Redo()
		{
			if (!_enabled || !this.CanRedo)
				return false;

			// if this is first redo after an undo, don't go too far!
			if (!_redoing)
				_ptr++;
			_redoing = true;

			// make sure we can do the redo
			if (!this.CanRedo)
			{
				// only a first redo, which stepped _ptr on, gets here: step back
				_ptr--;
				_redoing = false;
				return false;
			}

			// perform the redo and adjust pointer for next time
			bool ret = RestoreState(_ptr + 1);
			_ptr++;
			return ret;
		}

		public bool SaveState()
		{
			if (!_enabled)
				return false;
			if (_owner.Report == null)
				return false;

			// clear out redo-able items
			int i = _undo.Count;
			while (this.CanRedo)
			{
				i--;
				_undo.RemoveAt(i);
			}

			// cap size of stack
			while (i >= MAX_STACK_SIZE)
			{
				_undo.RemoveAt(0);
				i--;
				_ptr--;
			}

			// add new item to buffer
			C1.Win.C1Report.C1Report rpt = new C1.Win.C1Report.C1Report();
			rpt.CopyFrom(_owner.Report);
			_undo.Add(rpt);
			_ptr++;
			return true;
		}

		private bool RestoreState(int index)
		{
			if (index < 0 || index >= _undo.Count)
				return false;
			if (_owner.Report == null)
				return false;

			// restore undo state
			_owner.ClearSelection();
			_owner.Report.CopyFrom((C1.Win.C1Report.C1Report)_undo[index]);
			_owner.UpdateDimensions();
			_owner.Invalidate();
			_owner.FireSelectionChanged();
			return true;
		}

		#endregion
	}
}
