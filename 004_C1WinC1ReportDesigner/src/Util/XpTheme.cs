using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1ReportDesigner.Util
{
	/// <summary>
	/// Draws buttons and headers for a control in the classic (ControlPaint) style; the visual
	/// styles library is not used, so there is no theme handle to open or close.
	/// </summary>
	internal class XpTheme
	{
		internal XpTheme()
		{
		}

		/// <summary>Called when the theme changes and on dispose; no handle is held, so nothing is released.</summary>
		internal void Close()
		{
		}

		internal void DrawComboButton(Graphics g, Rectangle rc, ButtonState bs)
		{
			ControlPaint.DrawComboButton(g, rc, bs);
		}

		internal void DrawButton(Graphics g, Rectangle rc, ButtonState bs)
		{
			ControlPaint.DrawButton(g, rc, bs);
		}

		/// <summary>Fills a header with the brush (or the control colour) and draws its border:
		/// sunken when selected, else the given style (Adjust means raised).</summary>
		internal void DrawHeader(Graphics g, Rectangle rc, Brush br, Border3DStyle bs, bool selected)
		{
			g.FillRectangle(br != null ? br : SystemBrushes.Control, rc);
			if (selected)
				bs = Border3DStyle.SunkenOuter;
			else if (bs == Border3DStyle.Adjust)
				bs = Border3DStyle.RaisedInner;
			ControlPaint.DrawBorder3D(g, rc, bs);
		}
	}
}
