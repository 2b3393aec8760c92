using System;
using System.Windows.Forms;

using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// <see cref="C1ReportDesigner"/> keyboard message handler.
	/// </summary>
	internal class KeyboardHandler
	{
		//-------------------------------------------------------------------------
		#region Fields
		C1ReportDesigner _owner;
		/// <summary>
		/// Collects what changed across repeated key downs so undo is saved once and change events
		/// fire once on key up.
		/// </summary>
		KeyChangeFlags _changed;
		#endregion // Fields

		//-------------------------------------------------------------------------
		#region Constructor

		// ctor
		internal KeyboardHandler(C1ReportDesigner owner)
		{
			_owner = owner;
			_changed = KeyChangeFlags.None;
		}

		#endregion // Constructor

		//-------------------------------------------------------------------------
		#region Implementation

		// handle key presses
		internal void HandleKeyDown(KeyEventArgs e)
		{
			// default delta
			int dt = e.Shift ? 5 : 1;
			// handle keys
			switch (e.KeyCode)
			{
				// add or update selection
				case Keys.Tab:
					_owner.ShiftSelection(e.Shift);
					_changed |= KeyChangeFlags.SelectionChanged;
					e.Handled = true;
					break;

				// set the proper cursor based on the control key
				case Keys.ControlKey:
					_owner._mouseHandler.UpdateMoveCursor();
					break;

				// delete selected fields
				case Keys.Delete:
					// Undo is saved only on the first change of a key press, so auto-repeat gives
					// one undo step.
					if (_changed == KeyChangeFlags.None)
						_owner.SaveUndoState();
					_owner.DeleteSelection();
					_changed |= KeyChangeFlags.SelectionChanged;
					_changed |= KeyChangeFlags.ValuesChanged;
					break;

				// cancel wizard or keyboard sizing/moving
				case Keys.Escape:
					_owner._createFieldInfo = null;
					_owner._mouseHandler.ResetMouseState();
					break;

				// move or resize selected fields
				case Keys.Right:
					MoveSizeSelection(dt,0, e.Control);
					break;
				case Keys.Left:
					MoveSizeSelection(-dt,0, e.Control);
					break;
				case Keys.Up:
					MoveSizeSelection(0, -dt, e.Control);
					break;
				case Keys.Down:
					MoveSizeSelection(0, dt, e.Control);
					break;
				
				// F2 edits field content
				case Keys.F2:
					// Enter editing only by explicit key; letters start editing through
					// HandleKeyPress.
					_owner.StartEditingField();
					break;
			}

			// repaint if necessary
			_owner.Update();
		}

		// move or resize selection using the keyboard
		internal void MoveSizeSelection(int dx, int dy, bool resize)
		{
			// save state to be able to undo multiple changes
			if (_changed == KeyChangeFlags.None)
				_owner.SaveUndoState();

			// do it
			if (resize)
			{
				// Ctrl plus an arrow resizes; without Ctrl the arrow moves.
				_owner.ResizeSelection(dx, dy);
			}
			else
			{
				_owner.OffsetSelection(dx, dy);
			}

			// keep track of changes 
			_changed |= KeyChangeFlags.ValuesChanged;
		}

		// keyboard key went up
		internal void HandleKeyUp(KeyEventArgs e)
		{
			// set the proper cursor on ctrl key
			if (e.KeyCode == Keys.ControlKey)
			{
				_owner._mouseHandler.UpdateMoveCursor();
			}

			// fire changed events
			if ((_changed & KeyChangeFlags.SelectionChanged) != 0)
			{
				_owner.FireSelectionChanged();
			}
			if ((_changed & KeyChangeFlags.ValuesChanged) != 0)
			{
				_owner.FireValuesChanged();
			}
			// Reset makes the next key press save a fresh undo state.
			_changed = KeyChangeFlags.None;
		}

		// required for detecting the Tab key
		internal bool IsInputKey(Keys keyData)
		{
			// strip modifiersto avoid "Tab+Shift" problem 
			Keys key = keyData & ~(Keys.Alt | Keys.Shift | Keys.Control);

			// intercept special keys
			switch (key)
			{
				case Keys.Tab:
				case Keys.Right:
				case Keys.Left:
				case Keys.Up:
				case Keys.Down:
				case Keys.Delete:
					return true;
			}

			// intercept nothing else
			return false;
		}

		// handle key presses
		internal void HandleKeyPress(KeyPressEventArgs e)
		{
			// if it's a letter, start editing using this letter
			if (e.KeyChar >= ' ')
			{
				_owner.StartEditingField(e.KeyChar);
			}
		}
		#endregion // Implementation

		#region Private Classes
		// keyboard change flags
		[Flags]
			private enum KeyChangeFlags
		{
			/// <summary>None</summary>
			None = 0,
			/// <summary>The keyboard operation changed the report structure.</summary>
			ValuesChanged    = 0x1,
			/// <summary>The keyboard operation changed the current selection.</summary>
			SelectionChanged = 0x2
		}
		#endregion // Private Classes
	}
}
