/*
 * Windows Forms control base that drives its own native scroll bars through Win32 wrappers instead
 * of the framework's scrolling support. A logical content size (ScrollSize) and offset
 * (ScrollPosition) are kept in fields and pushed to the bars. Scroll-bar messages and the mouse
 * wheel compute a new target and route it back through ScrollPosition, so clamping, repainting and
 * OnScroll always run the same way. Offsets are stored negated: content scrolled 40 pixels down
 * gives ScrollPosition.Y = -40. While RedrawInternal is false, setters only store values, and
 * these are reapplied when it turns true; border style goes in through CreateParams and themed
 * parts are drawn through XpTheme.
 */
namespace C1.Win.C1ReportDesigner.Util
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;
	using C1.Util.Localization;

	[EditorBrowsable(EditorBrowsableState.Never)]
	public abstract class ScrollableControl : Control
	{
		/// <summary>
		/// Scroll request codes carried in the low word of a WM_HSCROLL or WM_VSCROLL wParam, as
		/// defined by Win32.
		/// </summary>
		private const int SB_LINEUP = 0;
		private const int SB_LINEDOWN = 1;
		private const int SB_PAGEUP = 2;
		private const int SB_PAGEDOWN = 3;
		private const int SB_THUMBPOSITION = 4;
		private const int SB_THUMBTRACK = 5;
		private const int SB_TOP = 6;
		private const int SB_BOTTOM = 7;
		private const int SB_ENDSCROLL = 8;

		private BorderStyleEnum _borderStyle;
		private System.Windows.Forms.ScrollBars _scrollBars;
		/// <summary>
		/// Derived from ScrollBars in its setter; an axis without a bar is clamped by hand in
		/// SetScrollPosition and gets a zero range in SetScrollSize.
		/// </summary>
		private bool _sbHorz;
		private bool _sbVert;
		private ToolTip _scrollTip;
		private Cursor _userCursor;
		/// <summary>
		/// Non-positive offsets, the negation of the native scroll-bar positions.
		/// </summary>
		private System.Drawing.Point _scrollPos = new System.Drawing.Point(0, 0);
		private System.Drawing.Size _scrollSize = new System.Drawing.Size(0, 0);
		/// <summary>
		/// Client size at which the bars were last laid out; setting it to (-1,-1) forces the
		/// ScrollSize setter past its no-change early return.
		/// </summary>
		private System.Drawing.Size _clientSize = new System.Drawing.Size(0, 0);
		/// <summary>
		/// Line step for arrow clicks and the wheel; it starts at zero, so those inputs do not move
		/// the content until a subclass sets it.
		/// </summary>
		private System.Drawing.Size _smallChange = new System.Drawing.Size(0, 0);
		private bool _track = true;
		private bool _redraw = true;
		private bool _useScrollWindow = false;
		/// <summary>
		/// Re-entrancy guard: changing the scroll ranges can resize the client area, which calls
		/// OnSizeChanged, which would set ScrollSize again.
		/// </summary>
		private bool _settingScrollSize = false;
		private XpTheme _theme;

		/// <summary>Creates the theme and sets the declared defaults.</summary>
		protected ScrollableControl()
		{
			_theme = new XpTheme();
			_borderStyle = BorderStyleEnum.Fixed3D;
			// Set through the property so the bar flags are derived and the layout in ScrollSize
			// runs.
			ScrollBars = System.Windows.Forms.ScrollBars.Both;
		}

		#region dispose

		/// <summary>
		/// Empties and disposes the tooltip and closes the theme before the base dispose; nulling
		/// both fields makes a second call skip them.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (_scrollTip != null)
			{
				_scrollTip.AutomaticDelay = 0;
				_scrollTip.RemoveAll();
				_scrollTip.Dispose();
				_scrollTip = null;
			}
			if (_theme != null)
			{
				_theme.Close();
				_theme = null;
			}

			base.Dispose (disposing);
		}
		#endregion

		#region Scrollbars

		[
		C1Category("Layout"),
		Browsable(true),
		C1Description("ScrollBars", "Gets or sets which scroll bars should appear on the control."),
		DefaultValue(ScrollBars.Both)
		]
		public System.Windows.Forms.ScrollBars ScrollBars
		{
			get
			{
				return _scrollBars;
			}
			set
			{
				_scrollBars = value;
				_sbHorz = (_scrollBars == System.Windows.Forms.ScrollBars.Horizontal || _scrollBars == System.Windows.Forms.ScrollBars.Both);
				_sbVert = (_scrollBars == System.Windows.Forms.ScrollBars.Vertical || _scrollBars == System.Windows.Forms.ScrollBars.Both);
				// Forces the ScrollSize assignment below to re-lay out the bars for the new bar
				// set even though the size itself is unchanged.
				_clientSize = new System.Drawing.Size(-1, -1);
				ScrollSize = _scrollSize;
				Invalidate();
			}
		}

		[Browsable(false)]
		internal System.Drawing.Size ScrollSize
		{
			get
			{
				return _scrollSize;
			}
			set
			{
				// With redraw suspended the size is only stored; RedrawInternal reapplies it
				// later.
				if (_redraw)
				{
					int count;
					Size sz;

					if (value == _scrollSize && ClientSize == _clientSize) return;
					if (_settingScrollSize) return;
					_settingScrollSize = true;

					// Both ranges are cleared first so the bars disappear and ClientSize is
					// measured over the full area.
					SetScrollSize(1, 0, 0);
					SetScrollSize(0, 0, 0);

					sz = ClientSize;
					// Showing one bar shrinks the client area, which can make the other bar
					// necessary, so passes repeat, up to five, until ClientSize stops changing.
					// Example: content 500x300 in a 400x350 client needs a horizontal bar; its
					// appearance lowers the client height, the vertical range still fits, and the
					// next pass sees the same size and stops.
					for (count = 0; count < 5; ++count)
					{
						SetScrollSize(0, value.Width, sz.Width+1);
						SetScrollSize(1, value.Height, sz.Height+1);
						if (sz == ClientSize) break;
						sz = ClientSize;
					}
					_scrollSize = value;
					_clientSize = ClientSize;

					// Reapplies the stored offset so it is clamped to the new ranges.
					SetScrollPosition(_scrollPos);

					_settingScrollSize = false;
				}
				else
				{
					_scrollSize = value;
				}
			}
		}

		[
		Browsable(false)
		]
		internal Size SmallChange
		{
			get
			{
				return _smallChange;
			}
			set
			{
				_smallChange = value;
			}
		}

		[
		Browsable(false)
		]
		internal bool UseScrollWindow
		{
			get
			{
				return _useScrollWindow;
			}
			set
			{
				_useScrollWindow = value;
			}
		}
		#endregion

		#region ScrollPosition property

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		C1Description("ScrollPosition", "Gets or sets the current scroll position.")
		]
		public System.Drawing.Point ScrollPosition
		{
			get
			{
				return _scrollPos;
			}
			set
			{
				SetScrollPosition(value);
			}
		}

		/// <summary>
		/// Negates the requested offset into scroll-bar units and lets the native bar clamp it by
		/// setting and reading it back.
		/// </summary>
		private void SetScrollPosition(System.Drawing.Point value)
		{
			if (!_redraw)
			{
				_scrollPos = value;
			}
			else
			{
				System.Drawing.Point newPos;
				System.Drawing.Point delta;
				Win32.RECT rc = (Win32.RECT)Rectangle.Empty;

				int x, y;

				// Record the scroll positions
				SetScrollPos(0, -value.X);
				SetScrollPos(1, -value.Y);
				x = GetScrollPos(0);
				y = GetScrollPos(1);

				if (!_sbHorz)
				{
					// An axis without a bar is clamped by hand to 0..(content minus client).
					// Example: height 300, client 200, requested Y -500 gives y = min(500, 100) =
					// 100, so the new Y is -100.
					x = Math.Min(-value.X, _scrollSize.Width - ClientSize.Width);
					if (x < 0) x = 0;
				}
				if (!_sbVert)
				{
					y = Math.Min(-value.Y, _scrollSize.Height - ClientSize.Height);
					if (y < 0) y = 0;
				}

				// Wind it back up to point
				newPos = new System.Drawing.Point(-x, -y);
				// Nothing moved: no notifications and no repaint.
				if (newPos == _scrollPos) return;

				// Track the change
				delta = new System.Drawing.Point(newPos.X - _scrollPos.X, newPos.Y - _scrollPos.Y);

				// Scroll the window and track any areas that will have to be redrawn manually
				if (_useScrollWindow && BackgroundImage == null)
					rc = (Win32.RECT)BuildScrollableRectangle(delta.X, delta.Y);

				// Flushes pending paints before the existing pixels are shifted, but only when a
				// rectangle will be scrolled.
				if (rc.width > 0) Update();

				// Stored before OnScroll so handlers see the new offset.
				_scrollPos = newPos;

				// Send out scrolled notifications
				if (delta.X != 0) OnScroll(System.Windows.Forms.ScrollBars.Horizontal);
				// OnScroll is raised once per axis that moved, before the window contents are
				// shifted.
				if (delta.Y != 0) OnScroll(System.Windows.Forms.ScrollBars.Vertical);

				if (rc.width > 0)
				{
					ScrollWindow(rc, delta.X, delta.Y);
				}
				else
					Invalidate();
			}
		}
		#endregion

		#region ScrollTrack property

		[
		Category("Behavior"),
		Browsable(true),
		C1Description("ScrollTrack", "Gets or sets whether the control should scroll as the user drags the scrollbar thumb."),
		DefaultValue(true)
		]
		public bool ScrollTrack
		{
			get
			{
				return _track;
			}
			set
			{
				_track = value;
			}
		}
		#endregion

		#region ScrollTips properties

		[
		Category("Behavior"),
		Browsable(true),
		C1Description("ScrollTips", "Gets or sets whether the control should display tooltips as the user scrolls vertically."),
		DefaultValue(false)
		]
		public bool ScrollTips
		{
			get
			{
				// True only when a tooltip exists and is active.
				return _scrollTip != null && _scrollTip.Active;
			}
			set
			{
				if (value == ScrollTips) return;

				// The tooltip is created lazily on first enable; the text " " registers the
				// control, and the long InitialDelay keeps it from popping up on hover until thumb
				// tracking lowers it.
				if (_scrollTip == null && value)
				{
					try
					{
						_scrollTip = new ToolTip();
						_scrollTip.ShowAlways = false;
						_scrollTip.Active = value;
						_scrollTip.SetToolTip(this, " ");
						_scrollTip.InitialDelay = 30000;
					}
					catch
					{
						// If construction failed partway, whatever tooltip was created is still
						// given the requested state.
						if (_scrollTip != null) _scrollTip.Active = value;
					}
				}
				else	
					if (_scrollTip != null)_scrollTip.Active = value;
			}
		}

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		C1Description("ScrollTipText", "Gets or sets the tooltip text displayed as the user scrolls vertically.")
		]
		public string ScrollTipText
		{
			get
			{
				// Empty while tips were never enabled; the setter drops text when no tooltip
				// exists.
				if (_scrollTip == null) return "";
				return _scrollTip.GetToolTip(this);
			}
			set
			{
				if (value == ScrollTipText) return;
				if (_scrollTip != null)
					_scrollTip.SetToolTip(this, value);
			}
		}
		#endregion

		#region BorderStyle

		[
		Browsable(true),
		DefaultValue(BorderStyleEnum.Fixed3D),
		Category("Appearance"),
		C1Description("BorderStyle", "Gets or sets the type of border around the control.")
		]
		public BorderStyleEnum BorderStyle
		{
			get
			{
				return _borderStyle;
			}
			set
			{
				if (_borderStyle == value) return;
				_borderStyle = value;

				// Recreates the styles so CreateParams applies the new border.
				UpdateStyles();
			}
		}
		#endregion

		#region Cursor property

		[
		C1Description("Cursor", "Gets or sets the cursor that appears when the mouse moves over the control.")
		]
		public override Cursor Cursor
		{
			get
			{
				return base.Cursor;
			}
			set
			{
				// Remembers the cursor the user chose so CursorInternal can restore it.
				_userCursor = value;
				if (value != base.Cursor) base.Cursor = value;
			}
		}

		internal Cursor CursorInternal
		{
			get
			{
				return base.Cursor;
			}
			set
			{
				// Used for temporary cursors; passing null returns to the user's cursor.
				if (value == null) value = _userCursor;
				if (value != base.Cursor) base.Cursor = value;
			}
		}
		#endregion

		#region RedrawInternal property

		internal bool RedrawInternal
		{
			get
			{
				return _redraw;
			}
			set
			{
				if (_redraw == value) return;
				_redraw = value;

				// Turning redraw back on re-lays out the bars, re-clamps the offset and repaints;
				// turning it off only stops native updates.
				if (_redraw)
				{
					_clientSize = new System.Drawing.Size(-1, -1);
					ScrollSize = _scrollSize;
					ScrollPosition = _scrollPos;
					Invalidate();
				}
			}
		}
		#endregion

		#region Drawing Helpers

		protected internal void DrawComboButton(Graphics g, Rectangle rc, ButtonState bs)
		{
			_theme.DrawComboButton(g, rc, bs);
		}

		protected internal void DrawButton(Graphics g, Rectangle rc, ButtonState bs)
		{
			_theme.DrawButton(g, rc, bs);
		}

		protected internal void DrawHeader(Graphics g, Rectangle rc, Brush br, Border3DStyle bs, bool selected)
		{
			_theme.DrawHeader(g, rc, br, bs, selected);
		}

		/// <summary>
		/// Overloads without a border style pass Border3DStyle.Adjust, and those without a brush
		/// pass null.
		/// </summary>
		protected internal void DrawHeader(Graphics g, Rectangle rc, Brush br, bool selected)
		{
			_theme.DrawHeader(g, rc, br, Border3DStyle.Adjust, selected);
		}

		protected internal void DrawHeader(Graphics g, Rectangle rc, Border3DStyle bs, bool selected)
		{
			_theme.DrawHeader(g, rc, null, bs, selected);
		}
		#endregion

		#region Protected methods
		/// <summary>
		/// Called on WM_IME_STARTCOMPOSITION; the message still goes on to the base window
		/// procedure.
		/// </summary>
		protected virtual void OnImeStartComposition()
		{}
		/// <summary>
		/// Default repaints the whole control.
		/// </summary>
		protected virtual void OnScroll(System.Windows.Forms.ScrollBars sb)
		{
			Invalidate();
		}
		/// <summary>
		/// Receives the vertical bar position being dragged, in positive units, during thumb
		/// tracking with tips active.
		/// </summary>
		protected virtual void OnScrollTip(int newValue)
		{}

		/// <summary>
		/// Its size is the page step for page up and page down.
		/// </summary>
		public virtual Rectangle ScrollableRectangle
		{
			get
			{
				return ClientRectangle;
			}
		}

		/// <summary>
		/// Receives the pending scroll delta; the default ignores it and returns the whole
		/// scrollable area.
		/// </summary>
		protected virtual Rectangle BuildScrollableRectangle(int dx, int dy)
		{
			return ScrollableRectangle;
		}
		#endregion

		#region Overridden methods

		/// <summary>
		/// Grows the requested size by a bar's thickness on each axis whose content exceeds it.
		/// Example: content 800x300 with a request of 600x400 adds the horizontal bar height to y,
		/// and 300 does not exceed the new y, so x stays 600.
		/// </summary>
		protected override void SetClientSizeCore(int x, int y) 
		{
			// make sure the non-client area reflects the presence of the scroll bars
			//	if we don't do this, when we shrink, we can actually see the lack of the scroll bars
			if (_scrollSize.Width > x) 
				y += SystemInformation.HorizontalScrollBarHeight;

			if (_scrollSize.Height > y) 
				x += SystemInformation.VerticalScrollBarWidth;

			base.SetClientSizeCore (x, y);
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			// Ignored while the ScrollSize setter itself resizes the control; otherwise the layout
			// is redone, and it passes the no-change check because ClientSize now differs.
			if (_settingScrollSize) return;

			ScrollSize = _scrollSize;
			base.OnSizeChanged (e);
		}
		// Not using ScrollableControl, so need to handle
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			int ticks;
			Point scrollPos;

			// Integer division, so a delta under 120 gives no movement. Example: delta 120, 3
			// wheel lines, line step 20 gives Y += 60, moving -100 to -40, that is upward; Shift
			// multiplies by 10 and Control scrolls horizontally.
			ticks = e.Delta/120;
			ticks *= SystemInformation.MouseWheelScrollLines;
			if((ModifierKeys & Keys.Shift) != 0) ticks *= 10;
			scrollPos = ScrollPosition;
			if((ModifierKeys & Keys.Control) != 0) scrollPos.X += ticks * _smallChange.Width;
			else scrollPos.Y += ticks * _smallChange.Height;
			ScrollPosition = scrollPos;
		}
		#endregion

		#region CreateParams

		// This is the overridden function to hook into the CreateParams in order to get our specific
		// window styles used 
		protected override CreateParams CreateParams
		{
			get
			{
				CreateParams cp = base.CreateParams;

				// Keeps child and sibling windows out of this control's painting.
				cp.Style |= unchecked((int)(Win32.Styles.WS_CLIPCHILDREN|Win32.Styles.WS_CLIPSIBLINGS));

				// Based on our border style, set the window style
				switch (_borderStyle)
				{
					case BorderStyleEnum.FixedSingle:
						cp.Style |= (int)Win32.Styles.WS_BORDER;
						break;
					case BorderStyleEnum.Fixed3D:
						cp.ExStyle |= (int)Win32.ExStyles.WS_EX_CLIENTEDGE;
						break;
					case BorderStyleEnum.Light3D:
						cp.ExStyle |= (int)Win32.ExStyles.WS_EX_STATICEDGE;
						break;
				}

				return cp;
			}
		}
		#endregion

		#region WndProc

		// The window procedure for the control. This is overridden so the base class can handle
		// the message then the control can then perform its own values updating and handling
		protected override void WndProc(ref Message m)
		{
			switch (m.Msg)
			{
				case (int)Win32.Msgs.WM_IME_STARTCOMPOSITION:
					OnImeStartComposition();
					break;
				case (int)Win32.Msgs.WM_HSCROLL:
				case (int)Win32.Msgs.WM_VSCROLL:
					// Scroll messages are handled entirely here and never reach the base window
					// procedure.
					HandleScrollMessage(m);
					return;
				case (int)Win32.Msgs.WM_THEMECHANGED:
					// Closes the current theme data; the message still reaches the base.
					_theme.Close();
					break;
			}

			base.WndProc(ref m);
		}

		private void HandleScrollMessage(Message m)
		{
			int wParam = (int)m.WParam;
			int nBar;
			int smallChange;
			int largeChange;
			int scrollTo;

			switch (m.Msg)
			{
				case (int)Win32.Msgs.WM_HSCROLL:
					nBar = 0;
					smallChange = _smallChange.Width;
					largeChange = ScrollableRectangle.Width;
					break;
				case (int)Win32.Msgs.WM_VSCROLL:
					nBar = 1;
					smallChange = _smallChange.Height;
					largeChange = ScrollableRectangle.Height;
					break;
				default:
					throw new Exception("Unexpected message in scroll routine");
			}

			scrollTo = GetScrollPos(nBar);
			// The low word of wParam is the request code; the starting point is the current native
			// position in positive units.
			switch (wParam & 0xffff)
			{
					// scroll to beginning or end
				case SB_TOP:
					scrollTo = 0; break;
				case SB_BOTTOM:
					// Stands for past the end; the offset actually applied is the one read back
					// from the bar below.
					scrollTo = int.MaxValue; break;
					// Scroll lines
				case SB_LINEDOWN:
					scrollTo += smallChange; break;
				case SB_LINEUP:
					scrollTo -= smallChange; break;
					// Scroll pages
				case SB_PAGEDOWN:
					scrollTo += largeChange;
					break;
				case SB_PAGEUP:
					scrollTo += -largeChange;
					break;
					// Dragging scroll thumb
				case SB_THUMBPOSITION:
					scrollTo = GetTrackPos(nBar); break;
				case SB_THUMBTRACK:
					scrollTo = GetTrackPos(nBar);
					// Update the tooltip 
					if (m.Msg == (int)Win32.Msgs.WM_VSCROLL && _scrollTip != null && _scrollTip.Active)
					{
						_scrollTip.InitialDelay = 30;
						_scrollTip.ReshowDelay = 30000;
						OnScrollTip(scrollTo);
					}
					// With ScrollTrack off, dragging moves only the thumb, and the content follows
					// on SB_THUMBPOSITION when the thumb is released.
					if (!_track) return;
					break;
				case SB_ENDSCROLL:
					if (_scrollTip != null && _scrollTip.Active)
					{
						// Workaround - tooltip won't go away, so we 
						// have to deactivate/reactivate to make it disappear after scrolling
						_scrollTip.InitialDelay = 30000;
						_scrollTip.Active = false;
						_scrollTip.Active = true;
					}
					break;
			}
			// Unchanged position: no update.
			if (scrollTo == GetScrollPos(nBar)) return;
			SetScrollPos(nBar, scrollTo);

			// Now update our values and let the control repaint
			Point newPos = _scrollPos;
			// Reads back the native positions and negates them; an axis without a bar keeps its
			// stored offset.
			if (_sbHorz) newPos.X = -GetScrollPos(0);
			if (_sbVert) newPos.Y = -GetScrollPos(1);
			// Goes through ScrollPosition so clamping, OnScroll and repainting apply.
			ScrollPosition = newPos;
		}
		#endregion

		#region Scroll Wrappers
		/// <summary>
		/// nBar 0 is the horizontal bar and 1 the vertical; each wrapper uses Handle.
		/// </summary>
		private int GetScrollSize(int nBar)
		{
			return Win32.GetScrollRange(Handle, nBar);
		}

		private int GetScrollPos(int nBar)
		{
			return Win32.GetScrollPos(Handle, nBar);
		}

		private int GetTrackPos(int nBar)
		{
			return Win32.GetTrackPos(Handle, nBar);
		}

		private int SetScrollPos(int nBar, int pos)
		{
			return Win32.SetScrollPos(Handle, nBar, pos);
		}

		private int SetScrollSize(int nBar, int size, int pageSize)
		{
			// need to ensure that the scroll size is 0 if we're not showing that scroll bar
			//	it screws up the client rect otherwise.  While it is true that this scroll size doesn't
			//	affect the none displayed scroll bar, it does affect the bounding rectangle for the 
			//	client
			if (!_sbHorz && nBar == 0) size = 0;
			if (!_sbVert && nBar == 1) size = 0;

			return Win32.SetScrollSize(Handle, nBar, size, pageSize);
		}

		private int ScrollWindow(Win32.RECT rc, int dx, int dy)
		{
			return Win32.ScrollWindow(Handle, ref rc, dx, dy);
		}
		#endregion
	}
}
