/*
 * Paints the designer's rulers and holds their appearance; each setter repaints the owner. The
 * draw methods read the owner's ruler sizes, grid tick spacing and scroll position, place tick
 * marks and numeric labels along a bordered band, then exclude the ruler strip from the clip so
 * later painting leaves it untouched.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Report;
using C1.Win.C1ReportDesigner.Util;

namespace C1.Win.C1ReportDesigner
{
	[TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
	public class Ruler
	{
		/// <summary>
		/// Inset in pixels between the ruler strip edge and the bordered band inside it.
		/// </summary>
		internal const int		SZ_RULER = 3;

		/// <summary>
		/// Shared by all rulers and created by the first constructor call.
		/// </summary>
		internal static StringFormat	_sf;
		C1ReportDesigner		_owner;
		SolidBrush				_brBack;
		SolidBrush				_brEmpty;
		SolidBrush				_brFore;				// for painting text!
		Border3DStyle			_bdrStyle;
		Font					_font;
		ShowRulerFlags			_show;


		internal Ruler(C1ReportDesigner owner)
		{
			if (_sf == null)
			{
				_sf = new StringFormat(StringFormatFlags.NoWrap);
				_sf.Alignment = StringAlignment.Center;
				_sf.LineAlignment = StringAlignment.Center;
			}
			_owner = owner;
			_font = new Font("Tahoma", 7);
			_brBack = (SolidBrush)SystemBrushes.Window;
			_brEmpty = (SolidBrush)SystemBrushes.ControlDark;
			_brFore = (SolidBrush)SystemBrushes.WindowText;
			_bdrStyle = Border3DStyle.SunkenInner;
			_show = ShowRulerFlags.Both;
		}

		#region public API

		[DefaultValue(Border3DStyle.SunkenInner), Description("Gets or sets the style of the border drawn around the ruler.")]
		public Border3DStyle BorderStyle
		{
			get { return _bdrStyle; }
			set { _bdrStyle = value; _owner.Invalidate(); }
		}

		[DefaultValue(typeof(Font), "Tahoma, 7pt"), Description("Gets or sets the font used to paint values on the ruler.")]
		public Font Font
		{
			get { return _font; }
			set { _font = value; _owner.Invalidate(); }
		}

		[DefaultValue(typeof(Color), "Window"), Description("Gets or sets the background color of the ruler over the page.")]
		public Color BackColor
		{
			get { return _brBack.Color; }
			set { _brBack = new SolidBrush(value); _owner.Invalidate(); }
		}

		[DefaultValue(typeof(Color), "ControlDark"), Description("Gets or sets the background color of the ruler beyond the edge of the page.")]
		public Color BackColorEmpty
		{
			get { return _brEmpty.Color; }
			set { _brEmpty = new SolidBrush(value); _owner.Invalidate(); }
		}


		[DefaultValue(typeof(Color), "WindowText"), Description("Gets or sets the color used to paint values on the ruler.")]
		public Color ForeColor
		{
			get { return _brFore.Color; }
			set { _brFore = new SolidBrush(value); _owner.Invalidate(); }
		}

		[DefaultValue(ShowRulerFlags.Both), Description("Specifies whether the ruler should be displayed.")]
		public ShowRulerFlags Visible
		{
			get { return _show; }
			// Unlike the other setters this repaints at once with Refresh rather than Invalidate.
			set { _show = value; _owner.Refresh(); }
		}

		#endregion


		#region private methods

		internal void DrawRulerHorz(Graphics g)
		{
			// A zero height means the horizontal ruler is hidden; SectionInfoCollection.Update
			// sets it from Visible.
			if (_owner._cyRuler == 0)
				return;
			System.Globalization.CultureInfo ci = System.Globalization.CultureInfo.CurrentCulture;

			Point ppt = _owner.Grid._pixPerTick;
			int minor = _owner.Grid._minorTicks;

			// horiz ruler over sections area
			Rectangle rc = new Rectangle(0, 0, 32000, _owner._cyRuler);
			// The 32000-pixel width stretches the strip past the right edge; the Graphics clip
			// bounds what is painted.
			g.FillRectangle(_owner._brSection, rc);

			// horiz ruler over design pane
			Rectangle rcF = rc;
			rcF.X += _owner._cxRuler;
			rcF.Width = 32000;
			rcF.Inflate(0, -SZ_RULER);
			g.FillRectangle(_brBack, rcF);
			Win32.DrawBorder3D(g, rcF, _bdrStyle);

			// fill area beyond page borders with different color
			if (_owner._report != null)
			{
				Layout l = _owner._report.Layout;
				double w = l.PageSize.Width - l.MarginLeft - l.MarginRight;
				// xo is the printable page width's right edge relative to the band start, after
				// scrolling; from there rightward the band gets the empty color.
				int xo = _owner.ScrollPosition.X + _owner.ToPixelsX(w);
				if (xo > 0)
				{
					Rectangle rce = rcF;
					rce.X = rcF.X + xo;
					g.FillRectangle(_brEmpty, rce);
				}
			}

			// draw ticks and labels
			int cx = ppt.X;
			int rcR = (int)g.ClipBounds.Right;
			Rectangle rcT = rcF;
			rcT.Offset(_owner.ScrollPosition.X, 1);
			rcT.Width = 0;
			// A zero-width rectangle inflated by its own height becomes a label box twice the band
			// height wide, centered on the tick.
			rcT.Inflate(rcT.Height, 0);
			for (int i = 1; ; i++)
			{
				rcT.Offset(cx, 0);
				if (rcT.Right >= rcR)
					break;
				// Ticks at or left of the band start are skipped but still counted, keeping
				// numbering aligned with the page.
				if (rcT.Left > rcF.Left)
				{
					// Example with minor 8: i = 3 draws a 1-pixel mark, i = 4 a 4-pixel mark, and
					// i = 8 the label 1.
					if ((i % minor) != 0)
					{
						Rectangle rcM = rcT;
						rcM.X = (rcT.Left + rcT.Right) / 2;
						rcM.Y = (rcT.Top + rcT.Bottom) / 2 - 1;
						rcM.Width = 1;
						rcM.Height = (i % (minor / 2)) != 0 ? 1 : 4;
						g.FillRectangle(_brFore, rcM);
					}
					else
					{
						int n = i / minor;
						g.DrawString(n.ToString(ci), _font, _brFore, rcT, _sf);
					}
				}
			}

			// paint separator
			rcF.X = _owner._cxRuler - 1;
			rcF.Y = rc.Bottom - 1;
			rcF.Height = 1;
			g.FillRectangle(_owner._brEdge, rcF);

			// exclude from updated area
			g.ExcludeClip(rc);
		}

		internal void DrawRulerVert(Graphics g, Rectangle rc)
		{
			if (_owner._cxRuler == 0)
				return;
			System.Globalization.CultureInfo ci = System.Globalization.CultureInfo.CurrentCulture;

			Point ppt = _owner.Grid._pixPerTick;
			int minor = _owner.Grid._minorTicks;

			// vert ruler over sections area
			Rectangle rc1 = rc;
			rc1.X = 0;
			rc1.Width = _owner._cxRuler;
			g.FillRectangle(_owner._brSection, rc1);

			// vert ruler over design pane
			Rectangle rcF = rc1;
			rcF.Inflate(-SZ_RULER, -1);
			// A band this short gets only its strip and separator, with no border, ticks or
			// labels.
			if (rcF.Height > SZ_RULER + 2)
			{
				g.FillRectangle(_brBack, rcF);
				Win32.DrawBorder3D(g, rcF, _bdrStyle);

				// draw ticks and labels
				int cy = ppt.Y;
				Rectangle rcT = rc1;
				rcT.Height = 0;
				// Label boxes here are twice the strip width tall, centered on each tick.
				rcT.Inflate(0, rcT.Width);
				for (int i = 1; ; i++)
				{
					rcT.Offset(0, cy);
					if (rcT.Bottom >= rcF.Bottom)
						break;
					// The loop ends once a label box's bottom reaches the band bottom, so ticks
					// that close to the edge are not drawn.
					if (rcT.Bottom > rcF.Top)
					{
						if ((i % minor) != 0)
						{
							Rectangle rcM = rcT;
							rcM.X = (rcT.Left + rcT.Right) / 2;
							rcM.Y = (rcT.Top + rcT.Bottom) / 2;
							rcM.Width = (i % (minor / 2)) != 0 ? 1 : 4;
							rcM.Height = 1;
							g.FillRectangle(_brFore, rcM);
						}
						else
						{
							int n = i / minor;
							g.DrawString(n.ToString(ci), _font, _brFore, rcT, _sf);
						}
					}
				}
			}

			// paint separator
			if (rcF.Height > 0)
			{
				// Undoes the 1-pixel vertical inset so the separator spans the full band height on
				// the strip's right edge.
				rcF.Inflate(0, 1);
				rcF.X = rc1.Right - 1;
				rcF.Width = 1;
				g.FillRectangle(_owner._brEdge, rcF);
			}

			// exclude from updated area
			g.ExcludeClip(rc1);
		}

		#endregion
	}
}
