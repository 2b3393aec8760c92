using System;
using System.Drawing;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace C1.Win.C1ReportDesigner.Util
{
	/// <summary>
	/// The window styles, messages, scroll bar and painting calls the control uses, in managed
	/// code: each control's scroll bars are child HScrollBar/VScrollBar controls whose scroll
	/// events reach the control's window procedure as WM_HSCROLL/WM_VSCROLL messages.
	/// Bar 0 is the horizontal bar, bar 1 the vertical one.
	/// </summary>
	internal static class Win32
	{
		internal struct RECT
		{
			public int left, top, right, bottom;

			public int width { get { return right - left; } }

			public static explicit operator RECT(Rectangle rc)
			{
				RECT r;
				r.left = rc.Left;
				r.top = rc.Top;
				r.right = rc.Right;
				r.bottom = rc.Bottom;
				return r;
			}
		}

		internal enum Styles : uint
		{
			WS_BORDER = 0x00800000,
			WS_CLIPCHILDREN = 0x02000000,
			WS_CLIPSIBLINGS = 0x04000000,
		}

		internal enum ExStyles : uint
		{
			WS_EX_STATICEDGE = 0x00020000,
			WS_EX_CLIENTEDGE = 0x00000200,
		}

		internal enum Msgs
		{
			WM_IME_STARTCOMPOSITION = 0x010D,
			WM_HSCROLL = 0x0114,
			WM_VSCROLL = 0x0115,
			WM_THEMECHANGED = 0x031A,
		}

		// scroll state of one control: its two bars, their ranges and the thumb being dragged
		class ScrollState
		{
			internal Control owner;
			internal ScrollBar[] bars = new ScrollBar[2];
			internal int[] size = new int[2];
			internal int trackPos;

			internal ScrollState(Control c)
			{
				owner = c;
				bars[0] = new HScrollBar();
				bars[1] = new VScrollBar();
				for (int i = 0; i < 2; i++)
				{
					int bar = i;
					bars[i].Visible = false;
					bars[i].TabStop = false;
					bars[i].Minimum = 0;
					bars[i].Scroll += delegate(object sender, ScrollEventArgs e) { OnScroll(bar, e); };
					c.Controls.Add(bars[i]);
				}
				c.Resize += delegate { Layout(); };
			}

			// the bar's own change becomes a scroll message; the control decides the position
			void OnScroll(int bar, ScrollEventArgs e)
			{
				trackPos = e.NewValue;
				Message m = Message.Create(owner.Handle, bar == 0 ? (int)Msgs.WM_HSCROLL : (int)Msgs.WM_VSCROLL,
					(IntPtr)(int)e.Type, bars[bar].Handle);
				_wndProc.Invoke(owner, new object[] { m });
				e.NewValue = bars[bar].Value;
			}

			// shows the bars whose range exceeds the visible extent and places them
			internal void Layout()
			{
				Size client = owner.ClientSize;
				int sbw = SystemInformation.VerticalScrollBarWidth;
				int sbh = SystemInformation.HorizontalScrollBarHeight;
				bool v = size[1] > client.Height;
				bool h = size[0] > client.Width - (v ? sbw : 0);
				if (h && !v)
					v = size[1] > client.Height - sbh;
				int w = client.Width - (v ? sbw : 0);
				int ht = client.Height - (h ? sbh : 0);
				Apply(0, h, new Rectangle(0, ht, Math.Max(w, 0), sbh), w);
				Apply(1, v, new Rectangle(w, 0, sbw, Math.Max(ht, 0)), ht);
			}

			void Apply(int bar, bool visible, Rectangle bounds, int page)
			{
				ScrollBar sb = bars[bar];
				if (visible)
				{
					sb.Maximum = Math.Max(size[bar] - 1, 0);
					sb.LargeChange = Math.Max(page, 1);
					sb.Value = Math.Min(sb.Value, MaxPos(bar));
					sb.Bounds = bounds;
				}
				else
					sb.Value = 0;
				sb.Visible = visible;
			}

			internal int MaxPos(int bar)
			{
				ScrollBar sb = bars[bar];
				return Math.Max(sb.Maximum - sb.LargeChange + 1, 0);
			}
		}

		static readonly MethodInfo _wndProc = typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);
		static readonly ConditionalWeakTable<Control, ScrollState> _states = new ConditionalWeakTable<Control, ScrollState>();

		static ScrollState State(IntPtr hwnd)
		{
			Control c = Control.FromHandle(hwnd);
			return _states.GetValue(c, delegate(Control key) { return new ScrollState(key); });
		}

		/// <summary>Gets the scroll range (the content size) of a bar.</summary>
		internal static int GetScrollRange(IntPtr hwnd, int nBar)
		{
			return State(hwnd).size[nBar];
		}

		/// <summary>Gets the position of a bar; a hidden bar is at 0.</summary>
		internal static int GetScrollPos(IntPtr hwnd, int nBar)
		{
			ScrollBar sb = State(hwnd).bars[nBar];
			return sb.Visible ? sb.Value : 0;
		}

		/// <summary>Gets the position of the thumb being dragged.</summary>
		internal static int GetTrackPos(IntPtr hwnd, int nBar)
		{
			return State(hwnd).trackPos;
		}

		/// <summary>Moves a bar, clamped to its range; returns the previous position.</summary>
		internal static int SetScrollPos(IntPtr hwnd, int nBar, int pos)
		{
			ScrollState st = State(hwnd);
			ScrollBar sb = st.bars[nBar];
			int old = sb.Value;
			if (sb.Visible)
				sb.Value = Math.Max(0, Math.Min(pos, st.MaxPos(nBar)));
			return old;
		}

		/// <summary>Sets the content size of a bar; the bar shows when the content does not fit.</summary>
		internal static int SetScrollSize(IntPtr hwnd, int nBar, int size, int pageSize)
		{
			ScrollState st = State(hwnd);
			st.size[nBar] = size;
			st.Layout();
			return size;
		}

		/// <summary>Scrolls the window contents: the whole rectangle is repainted.</summary>
		internal static int ScrollWindow(IntPtr hwnd, ref RECT rc, int dx, int dy)
		{
			Control.FromHandle(hwnd).Invalidate(Rectangle.FromLTRB(rc.left, rc.top, rc.right, rc.bottom));
			return 1;
		}

		internal static void DrawBorder3D(Graphics g, Rectangle rc, Border3DStyle style)
		{
			ControlPaint.DrawBorder3D(g, rc, style);
		}
	}
}
