using System;
using System.Drawing;
using System.Windows.Forms;

using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// Provides handlers for <see cref="C1ReportDesigner"/> control.
	/// </summary>
	public class MouseHandler
	{
		#region [[ INTERNAL ]]
		// Variables
		private C1ReportDesigner	_owner;
		private MouseStateEnum _state;
		private HitTestInfo _htDown;		// initial mouse down info
		private Marquee _marquee;   		// single & multi-selection marquee
		private Point _marqueeOffset;		// mouse offset in dragged selection
		private static Cursor _curCopy;
		private static Cursor _curDrag;
		private bool _copy;
		private bool _allowMove;
		private bool _allowCopy;
		// Mouse state
		internal enum MouseStateEnum
		{
			None,
			SizeWidth,
			SizeHeight,
			SizeField,
			PreMoveField,
			MoveField,
			Select,
		}

		#region Constructor
		// Constructor
		public MouseHandler(C1ReportDesigner owner)
		{
			_owner		= owner;
			_state		= MouseStateEnum.None;
			_marquee	= new Marquee(owner);

			// resources
			if (_curDrag == null)
			{
				_curDrag = new Cursor(GetResourceStream("Drag.cur"));
				_curCopy = new Cursor(GetResourceStream("Copy.cur"));
			}
		}
		/// <summary>
		/// Get resource file
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		private System.IO.Stream GetResourceStream(string name)
		{
			System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();
			string[] names = asm.GetManifestResourceNames();
			for (int i = 0; i < names.Length; i++)
			{
				if (names[i].EndsWith(name))
				{
					// The first resource whose name ends with the given name is returned; null is
					// returned if none matches.
					return asm.GetManifestResourceStream(names[i]);
				}
			}
			// resource not found
			return null;
		}
		#endregion

		#endregion

		#region [[ INTERNAL METHODS ]]
		// Handle initial mouse down
		internal void HandleDown(MouseEventArgs e)
		{
			// activate control (to receive keyboard for instance)
			if (!_owner.Focused)
				_owner.Focus();

			// process only left mouse button
			if ((e.Button & MouseButtons.Left) == 0)
				return;

			// compute info about hit location
			_htDown = _owner.HitTest(e.X, e.Y);

			// handle according to area
			switch (_htDown._code)
			{
				case HitCodeEnum.EdgeRight:
					// If the owner refuses the edge resize, the click falls through to clearing
					// the selection.
					if (_owner.FireResizeFieldSection(_htDown))
					{
						HandleDownEdgeRight(_htDown);
						return;
					}
					break;

				case HitCodeEnum.EdgeBottom:
					if (_owner.FireResizeFieldSection(_htDown))
					{
						HandleDownEdgeBottom(_htDown);
						return;
					}
					break;

				case HitCodeEnum.Field:
					if (HandleDownField(_htDown))
						return;
					break;

				case HitCodeEnum.Section:
					HandleDownSection(_htDown);
					return;

				case HitCodeEnum.SectionHdr:
					HandleDownSectionHdr(_htDown);
					return;
			}
			// unknown state
			_state = MouseStateEnum.None;

			// clear selection on click outside
			if (_owner._selection.Count > 0)
				_owner.ClearSelection();
			// raise selection changed on isdirty
			if (_owner._selection.IsDirty)
				_owner.FireSelectionChanged();
		}
		// Handle mouse movement
		internal void HandleMove(MouseEventArgs e)
		{
			// hover move
			if (e.Button == MouseButtons.None)
			{
				// While a field is being created, hover always shows a cross instead of the
				// hit-test cursors.
				if (_owner._createFieldInfo != null)
					_owner.SetTempCursor(Cursors.Cross);
				else
					HandleHover(e);
				return;
			}

			// actual move
			switch (_state)
			{
				case MouseStateEnum.Select:
					HandleMoveSelect(e);
					return;

				case MouseStateEnum.MoveField:
				case MouseStateEnum.PreMoveField:
					HandleMoveField(e);
					return;

				case MouseStateEnum.SizeField:
					HandleMoveSizeField(e);
					return;

				case MouseStateEnum.SizeWidth:
					HandleMoveSizeWidth(e);
					return;

				case MouseStateEnum.SizeHeight:
					HandleMoveSizeHeight(e);
					return;
			}
		}
		// Handle mouse hover
		internal void HandleHover(MouseEventArgs e)
		{
			// compute hit info
			HitTestInfo ht = _owner.HitTest(e.X, e.Y);
			switch (ht.Code)
			{
				case HitCodeEnum.EdgeRight:
				case HitCodeEnum.EdgeBottom:
				case HitCodeEnum.Section:
				case HitCodeEnum.Field:
					// When the owner refuses a resize, the cursor is left as it was.
					if (!_owner.FireResizeFieldSection(ht))
						return;
					break;
			}
			// set cursor to indicate what will happen on mouse down
			switch (ht._code)
			{
				case HitCodeEnum.EdgeBottom:
					_owner.SetTempCursor(Cursors.SizeNS);
					return;

				case HitCodeEnum.EdgeRight:
					_owner.SetTempCursor(Cursors.SizeWE);
					return;

				case HitCodeEnum.Field:
					switch (ht._hdl)
					{
						// Handle flags combine a horizontal and a vertical part; any other
						// combination, or none, restores the default cursor.
						case HitHandleFlags.Left | HitHandleFlags.CenterV:
						case HitHandleFlags.Right | HitHandleFlags.CenterV:
							_owner.SetTempCursor(Cursors.SizeWE);
							return;

						case HitHandleFlags.Center | HitHandleFlags.Top:
						case HitHandleFlags.Center | HitHandleFlags.Bottom:
							_owner.SetTempCursor(Cursors.SizeNS);
							return;

						case HitHandleFlags.Right | HitHandleFlags.Top:
						case HitHandleFlags.Left | HitHandleFlags.Bottom:
							_owner.SetTempCursor(Cursors.SizeNESW);
							return;

						case HitHandleFlags.Left | HitHandleFlags.Top:
						case HitHandleFlags.Right | HitHandleFlags.Bottom:
							_owner.SetTempCursor(Cursors.SizeNWSE);
							return;

						default:
							// restore cursor
							_owner.SetTempCursor(null);
							return;
					}

				default:
					// restore cursor
					_owner.SetTempCursor(null);
					return;
			}
		}
		// Handle mouse up
		internal void HandleUp(MouseEventArgs e)
		{
			// actual mouse up
			switch (_state)
			{
				case MouseStateEnum.Select:
					HandleUpSelect(e);
					break;

				case MouseStateEnum.SizeField:
					HandleUpSizeField(e);
					break;

				case MouseStateEnum.SizeWidth:
					HandleUpSizeWidth(e);
					break;

				case MouseStateEnum.SizeHeight:
					HandleUpSizeHeight(e);
					break;

				case MouseStateEnum.MoveField:
					HandleUpMoveField(e);
					break;
			}

			// handle paste section
			HitTestInfo ht = _owner.HitTest(e.X, e.Y);
			// Runs on every mouse up, whatever the state, so the paste target follows the section
			// under the release point.
			SelectSection(ht);

			// restore mouse state
			ResetMouseState();
		}

		// Select paste section and raise selection changed event if needed
		internal void SelectSection(HitTestInfo ht)
		{
			int sectionType = ht.SectionType;
			// The event fires only when the section type actually changes, which avoids repeated
			// notifications.
			if (sectionType != _owner._pasteSection)
			{
				_owner.Invalidate();
				_owner._selection.IsDirty = true;
				_owner._pasteSection = sectionType;
				_owner.FireSelectionChanged();
			}
		}

		// Reset mouse state
		internal void ResetMouseState()
		{
			// reset state
			if (_state != MouseStateEnum.None)
			{
				// erase marquee
				_marquee.Erase();
				// restore state
				_state = MouseStateEnum.None;
			}

			// reset cursors
			_copy = false;
			// Both flags go back to true so the next drag starts with no move or copy restriction.
			_allowMove = _allowCopy = true;
			_owner.SetTempCursor(null);
		}

		// Handle double click
		internal void HandleDoubleClick()
		{
			// suppress editing when double-clicking on resize handle
			if (_htDown._hdl != 0 && _owner.FireResizeFieldSection(_htDown))
			{
				// resize field to content size
				HandleAutoSizeField(_htDown);
			}
			else
			{
				// start editing field
				_owner.StartEditingField();
			}
		}
		#endregion

		#region [[ INTERNAL METHODS - field state ]]
		// Handle down on the field
		internal bool HandleDownField(HitTestInfo ht)
		{
			// check if this is a resize operation
			if (ht._hdl != 0 && _owner.FireResizeFieldSection(ht))
			{
				HandleDownSizeField(ht);
				return true;
			}

			// handle down on the field
			Field fld = ht.Field;

			// shift+field = select/toggle
			if ((Control.ModifierKeys & Keys.Shift) != 0)
			{
				_owner.SelectField(fld, SelectCmd.Toggle);
				_owner.FireSelectionChanged();
				return true;
			}

			// on simple click, clear selection and select item
			if (!_owner.IsFieldSelected(fld))
			{
				_owner.ClearSelection();
				_owner.SelectField(fld, SelectCmd.Select);
				_owner.FireSelectionChanged();
			}
			// move/copy allowed?
			if (!_owner.FireMoveCopyFields(out _allowMove, out _allowCopy))
				return false;
			// click on field = start dragging operation
			HandleDownMoveField(ht);
			return true;
		}
		// Handle down on a selected field: prepare to move the selection
		internal void HandleDownMoveField(HitTestInfo ht)
		{
			_state = MouseStateEnum.PreMoveField;
			// one rectangle per selected field, in selection order
			_marquee._rects.Clear();
			foreach (Field fld in _owner._selection)
				_marquee.AddRect(_owner.GetFieldRect(fld, true));
			Rectangle rc = _marquee.Bounds;
			_marqueeOffset = new Point(rc.X - ht.X, rc.Y - ht.Y);
		}
		// Handle active field move
		internal void HandleMoveField(MouseEventArgs e)
		{
			// switch from pre to move on threshold
			if (_state == MouseStateEnum.PreMoveField)
			{
				// move threshold = 4 pixels
				const int cxyThreshold	= 4;
				// Both axes must stay under 4 pixels to remain a click; moving 4 or more on either
				// axis starts the drag, so a plain click never moves fields.
				if (Math.Abs(e.X - _htDown.X) < cxyThreshold && Math.Abs(e.Y - _htDown.Y) < cxyThreshold)
					return;
				// currently moving
				_state = MouseStateEnum.MoveField;
				// select move/copy cursor
				UpdateMoveCursor();
			}
			// compute hit info
			HitTestInfo ht = _owner.HitTest(e.X, e.Y);
			// The pointer is shifted by the grab offset so the marquee's top-left, not the cursor,
			// lands on the grid.
			ht._pt.Offset(_marqueeOffset.X, _marqueeOffset.Y);
			ht.SnapToGrid();
			// calc movement
			Rectangle rc = _marquee.Bounds;
			int dx = ht.X - rc.X;
			int dy = ht.Y - rc.Y;
			if (dx == 0 && dy == 0)
				return;
			// keep on visible area
			int minX = _owner._cxRuler;
			if (rc.X + dx < minX)
				dx = minX - rc.X;
			// The top limit is the ruler plus 280 twips converted to pixels, so dragged fields
			// cannot pass above that band (on screen, so the scroll position is added).
			int minY = _owner._cyRuler + _owner.ToPixelsY(280) + _owner.ScrollPosition.Y;
			if (rc.Y + dy < minY)
				dy = minY - rc.Y;

			// relocate marquee
			_marquee.Erase();
			_marquee.Offset(dx, dy);
			_marquee.Draw();
		}
		// Handle field move up
		internal void HandleUpMoveField(MouseEventArgs e)
		{
			// recompute sections
			HitTestInfo ht = _owner.HitTest(e.X, e.Y);
			// A drop outside any section does nothing: no undo state is saved and no field is
			// changed.
			if (ht.Section == null)
				return;
			// same section: keep each field's own section
			SectionTypeEnum newType = (ht._sec == _htDown._sec)
				? (SectionTypeEnum)(-1)
				: ht.Section.Type;

			// save undo state
			_owner.SaveUndoState();

			// for copy operation, clone fields and reselect
			if (_copy)
			{
				// Copies are added to the report and replace the originals in the selection in
				// place, so index i still pairs each field with marquee rectangle i below.
				for (int i = 0; i < _owner._selection.Count; i++)
				{
					Field fldOld = (Field)_owner._selection[i];
					Field fldNew = _owner._report.Fields.Add(fldOld);
					_owner.EnsureUniqueName(fldNew);
					_owner._selection[i] = fldNew;
				}
			}
			// update field rectangles
			for (int i = 0; i < _owner._selection.Count; i++)
			{
				Field fld = (Field)_owner._selection[i];
				// Relies on the marquee holding one rectangle per selected field, in selection
				// order.
				Rectangle rc = (Rectangle)_marquee._rects[i];
				_owner.SetFieldRect(fld, rc, newType);
			}
			// invalidate
			if (_copy)
				_owner.FireSelectionChanged();
			else
				_owner.FireValuesChanged();
		}

		// Select correct move/copy cursor based on key modifier and current operation status
		internal void UpdateMoveCursor()
		{
			// skip if not moving
			if (_state != MouseStateEnum.MoveField)
				return;
			// use control?
			_copy = ((Control.ModifierKeys & Keys.Control) == 0) ? false : true;
			// must use control?
			if (_allowMove && !_allowCopy)
				_copy = false;
			else if (!_allowMove && _allowCopy)
				_copy = true;
			// set cursor
			_owner.SetTempCursor((_copy) ? _curCopy : _curDrag);
		}
		#endregion

		#region [[ INTERNAL FIELD METHODS - sizing ]]
		// Handle auto size field by dragging border
		internal void HandleAutoSizeField(HitTestInfo ht)
		{
			// resize field to fit content
			Field fld = ht.Field;
			Rectangle rc = _owner.GetFieldRect(fld, true);

			// compute width/height
			using (Graphics g = _owner.CreateGraphics())
			{
				// height
				if ((ht._hdl & HitHandleFlags.Bottom) != 0)
				{
					float h = g.MeasureString(fld.Text, fld.Font).Height;
					// The +1 makes up for the truncated fraction, so text measured at 12.3 pixels
					// gives a height of 13.
					rc.Height = (int)h + 1;
				}
				// width
				if ((ht._hdl & HitHandleFlags.Right) != 0)
				{
					float w = g.MeasureString(fld.Text, fld.Font).Width;
					rc.Width = (int)w + 1;
				}
			}
			// resize field
			_owner.SaveUndoState();
			_owner.SetFieldRect(fld, rc);

			// notify changes
			_owner.FireValuesChanged();
			// Double-click ends any resize state the preceding mouse down began.
			ResetMouseState();
		}
		// Handle down on the size handler
		internal void HandleDownSizeField(HitTestInfo ht)
		{
			// remember field state
			Field fld = ht.Field;

			// compute marquee rectangle
			_state = MouseStateEnum.SizeField;
			_marquee.SetRect(_owner.GetFieldRect(fld, true));
			_marquee.Draw();
		}
		// Handle field size
		internal void HandleMoveSizeField(MouseEventArgs e)
		{
			// erase current marquee
			_marquee.Erase();

			// get next hit test info
			HitTestInfo ht = new HitTestInfo(_owner, e.X, e.Y);
			ht.SnapToGrid();

			// get marquee rectangle
			Rectangle rc = _marquee.Bounds;

			// update size
			if ((_htDown._hdl & HitHandleFlags.Right) != 0)
				rc.Width = Math.Max(ht.X - rc.X, 0);
			if ((_htDown._hdl & HitHandleFlags.Bottom) != 0)
				rc.Height = Math.Max(ht.Y - rc.Y, 0);

			// update left/top
			if ((_htDown._hdl & HitHandleFlags.Left) != 0)
			{
				// keep on visible area
				int left = Math.Min(ht.X, rc.Right);
				int minX = _owner._cxRuler;
				if (left < minX)
					left = minX;
				rc.Width = rc.Right - left;
				rc.X = left;
			}
			if ((_htDown._hdl & HitHandleFlags.Top) != 0)
			{
				int top = Math.Min(ht.Y, rc.Bottom);
				// The top edge cannot go above the top of the section the drag started in (on
				// screen, so the scroll position is added).
				int minY = _owner.SI(_htDown._sec)._rc.Y + _owner.ScrollPosition.Y;
				if (top < minY)
					top = minY;
				rc.Height = rc.Bottom - top;
				rc.Y = top;
			}

			// draw new marquee
			_marquee.SetRect(rc);
			_marquee.Draw();
		}
		// Handle field size finish
		internal void HandleUpSizeField(MouseEventArgs e)
		{
			// erase current marquee
			_marquee.Erase();

			// apply change
			Rectangle rc = _marquee.Bounds;
			Field fld = _htDown.Field;
			_owner.SaveUndoState();
			_owner.SetFieldRect(fld, rc);

			// notify changes
			_owner.FireValuesChanged();
		}
		#endregion

		#region [[ INTERNAL METHODS - selection state ]]
		// Handle down on the section
		internal void HandleDownSection(HitTestInfo ht)
		{
			// remove selection on mouse down
			if ((Control.ModifierKeys & Keys.Shift) == 0)
				_owner.ClearSelection();
			// when creating a field, snap start point to grid
			if (_owner._createFieldInfo != null)
				_htDown.SnapToGrid();
			// setup marquee state
			_state = MouseStateEnum.Select;
			Rectangle rc = new Rectangle(_htDown.X, _htDown.Y, 0, 0);
			_marquee.SetRect(rc);
		}
		// Handle mouse down on the section header
		internal void HandleDownSectionHdr(HitTestInfo ht)
		{
			_owner.ClearSelection();
		}
		// Handle move select
		internal void HandleMoveSelect(MouseEventArgs e)
		{
			// remove marquee
			_marquee.Erase();

			// compute hit info
			HitTestInfo ht = new HitTestInfo(_owner, e.X, e.Y);
			
			// when creating a field, snap finish point to grid
			if (_owner._createFieldInfo != null)
				ht.SnapToGrid();

			// update marquee size
			Rectangle rc = _marquee.Bounds;
			// Width and height may go negative here; they are normalized only on mouse up.
			rc.Width  = ht.X - rc.X;
			rc.Height = ht.Y - rc.Y;
			_marquee.SetRect(rc);
			_marquee.Draw();
		}
		// Handle mouse up select
		internal void HandleUpSelect(MouseEventArgs e)
		{
			// remove marquee
			_marquee.Erase();

			// check if we are creating a field or not
			Rectangle rc = _marquee.BoundsNormal;
			if (_owner._createFieldInfo != null)
			{
				// create new field
				_owner.FireCreateField(rc);
			}
			else
			{
				// execute selection
				foreach (Field fld in _owner._report.Fields)
				{
					Rectangle rcFld = _owner.GetFieldRect(fld, true);
					// Zero-width or zero-height fields, such as lines, are grown by one pixel on
					// each side so the marquee can still hit them.
					if (rcFld.Width == 0 || rcFld.Height == 0)
						rcFld.Inflate(1, 1);
					if (rcFld.IntersectsWith(rc))
						_owner.SelectField(fld, SelectCmd.Select);
				}
				if (_owner._selection.IsDirty)
					_owner.FireSelectionChanged();
			}
		}
		#endregion

		#region [[ INTERNAL METHODS - size width ]]
		// Handle down on the right edge
		internal void HandleDownEdgeRight(HitTestInfo ht)
		{
			// setup marquee state
			_state = MouseStateEnum.SizeWidth;

			// initial marquee - vertical line below the ruler
			Rectangle rc = new Rectangle(0, 0, 0, 0);
			rc.Y = _owner._cyRuler;
			rc.X = ht.X;
			rc.Width = 2;
			// Extends from below the ruler to the bottom of the client area, so the line covers
			// every visible section.
			rc.Height = _owner.ClientRectangle.Height - rc.Y; // big enough to cover field area
			_marquee.SetRect(rc);
			_marquee.Draw(true);
		}
		// Handle mouse move size width
		internal void HandleMoveSizeWidth(MouseEventArgs e)
		{
			// snap mouse to grid & re-compute horizontal gap
			HitTestInfo ht = new HitTestInfo(_owner, e.X, e.Y);
			ht.SnapToGrid();

			// adjust gap to visible rect
			int x = ht.X;
			int xMin = _owner._cxRuler;
			int xMax = _owner.ClientRectangle.Right;
			if (x < xMin) x = xMin;
			if (x > xMax) x = xMax;

			// no change?
			Rectangle rc = _marquee.Bounds;
			if (x == rc.X)
				return;

			// erase & move marquee
			_marquee.Erase();
			rc.X = x;
			_marquee.SetRect(rc);
			_marquee.Draw(true);
		}
		// Handle mouse up size width
		internal void HandleUpSizeWidth(MouseEventArgs e)
		{
			// erase marquee
			_marquee.Erase();

			// new report width
			Layout layout = _owner._report.Layout;
			// The pixel distance from the mouse-down point becomes the twip change; a drag of 0 or
			// a width clamped to its old value returns without saving undo.
			double dx = _owner.ToTwipsX(_marquee.Bounds.X - _htDown.X);
			double newWidth = layout.Width + dx;
			if (newWidth < 0)
				newWidth = 0;
			if (newWidth == layout.Width)
				return;

			// save undo state
			_owner.SaveUndoState();

			// update report width
			layout.Width = newWidth;

			// update size parameters
			_owner.UpdateDimensions();
			// keep fields inside layout
			_owner.ValidateReportDimensions();

			// redraw
			_owner.Invalidate();

			// notify layout changed
			_owner.FireValuesChanged();
		}
		#endregion

		#region [[ INTERNAL METHODS - size height ]]
		// Handle down on the bottom edge
		internal void HandleDownEdgeBottom(HitTestInfo ht)
		{
			// setup marquee state
			_state = MouseStateEnum.SizeHeight;

			// initial marquee - move the whole ruler y
			Rectangle rc = new Rectangle(0, 0, 0, 0);
			rc.Y = ht.Y;
			rc.X = _owner._cxRuler;
			rc.Width = _owner.ClientRectangle.Width - rc.X;
			rc.Height = 2;
			_marquee.SetRect(rc);
			_marquee.Draw(true);
		}
		// Handle mouse move size height
		internal void HandleMoveSizeHeight(MouseEventArgs e)
		{
			// snap mouse to grid & re-compute main gap
			HitTestInfo ht = new HitTestInfo(_owner, e.X, e.Y);
			ht.SnapToGrid();

			// adjust gap to visible rect
			int y	= ht.Y;
			// Scroll position is added so the section's top is compared in the same coordinates as
			// the mouse; a section cannot be dragged to less than zero height.
			int yMin = _owner.SI(_htDown._sec)._rc.Y + _owner.ScrollPosition.Y;
			int yMax = _owner.ClientRectangle.Bottom;
			if (y < yMin) y = yMin;
			if (y > yMax) y = yMax;

			// no change?
			Rectangle rc = _marquee.Bounds;
			if (y == rc.Y)
				return;

			// erase & move marquee
			_marquee.Erase();
			rc.Y = y;
			_marquee.SetRect(rc);
			_marquee.Draw(true);
		}
		// Handle mouse up size height
		internal void HandleUpSizeHeight(MouseEventArgs e)
		{
			// erase marquee
			_marquee.Erase();

			// new section height
			Section sec = _owner._report.Sections[_htDown.SectionType];
			// The vertical pixel distance is converted with ToTwipsX, the horizontal conversion.
			double dy = _owner.ToTwipsX(_marquee.Bounds.Y - _htDown.Y);
			double newHeight = sec.Height + dy;
			if (newHeight < 0)
				newHeight = 0;
			if (newHeight == sec.Height)
				return;

			// save undo state
			_owner.SaveUndoState();

			// update section height
			sec.Height = newHeight;

			// refresh controls
			_owner.UpdateDimensions();
			// keep fields inside layout
			_owner.ValidateReportDimensions();
			_owner.Invalidate();

			// notify changes
			_owner.FireValuesChanged();

			// paste parameters are stored in Report, so when changing page size
			// we must notify event+update the properties dialog
			if (_owner.SelectedFields.Length == 0)
			{
				_owner._selection.IsDirty = true;
				_owner._pasteSection = _htDown.SectionType;
				_owner.FireSelectionChanged();
			}
		}
		#endregion
	}
}
