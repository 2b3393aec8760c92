using System;
using System.ComponentModel;
using System.Drawing;

namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// The design grid: one tick of the rulers, eight minor ticks to the inch. Dragged fields,
	/// edges and new field rectangles snap to it.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Grid
	{
		C1ReportDesigner _owner;
		internal Point _pixPerTick;
		internal int _minorTicks;

		internal Grid(C1ReportDesigner owner)
		{
			_owner = owner;
			_minorTicks = 8;
			_pixPerTick = new Point(Math.Max(owner.ToPixelsX(1440.0 / _minorTicks), 1), Math.Max(owner.ToPixelsY(1440.0 / _minorTicks), 1));
		}

		/// <summary>
		/// The point of a hit test moved to the nearest tick: horizontally from the left edge of
		/// the report, vertically from the top of the band the point lies in (as the rulers count).
		/// </summary>
		internal Point SnapToGrid(HitTestInfo ht)
		{
			Point pt = new Point(ht.X, ht.Y);
			Point scroll = _owner.ScrollPosition;
			int x0 = _owner._cxRuler + scroll.X;
			pt.X = x0 + Snap(pt.X - x0, _pixPerTick.X);
			int y0 = _owner._cyRuler;
			foreach (SectionInfo si in _owner._sectionCache)
			{
				if (pt.Y >= si._rcHeader.Top + scroll.Y)
					y0 = si._rc.Top + scroll.Y;
			}
			pt.Y = y0 + Snap(pt.Y - y0, _pixPerTick.Y);
			return pt;
		}

		static int Snap(int d, int step)
		{
			return (int)Math.Round((double)d / step, MidpointRounding.AwayFromZero) * step;
		}
	}
}
