/*
 * Builds the designer's list of report sections in display order and lays them out top to bottom.
 * Update rebuilds the list from the owner's report, sets the owner's ruler sizes from
 * Ruler.Visible, then stacks a caption strip and a body rectangle for each section below the
 * horizontal ruler and right of the vertical one. The rectangles reflect the report as of the last
 * Update.
 */
using System.Collections;
using System.Drawing;
using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	internal class SectionInfo
	{
		internal Section		_section;
		internal Group			_group;
		internal Rectangle		_rc;
		internal Rectangle		_rcHeader;

		internal SectionInfo(Section s, Group g)
		{
			_section = s;
			_group = g;
		}

		internal SectionInfo(Section s)
		{
			_section = s;
		}

		#region internal properties

		internal int Height
		{
			// Truncates the section height to an integer before callers convert it to pixels.
			get { return (int)_section.Height; }
		}

		internal string GroupCaption
		{
			get
			{
				if (_group == null)
					return string.Empty;
				// Empty caption for non-group sections; otherwise "Name (GroupBy)".
				return string.Format("{0} ({1})", _group.Name, _group.GroupBy);
			}
		}

		#endregion
	}

	internal class SectionInfoCollection : IEnumerable
	{
		C1ReportDesigner	_owner;
		ArrayList			_list;


		internal SectionInfoCollection(C1ReportDesigner owner)
		{
			_owner = owner;
			_list = new ArrayList();
		}

		internal SectionInfo this[int index]
		{
			get { return (SectionInfo)_list[index]; }
		}

		IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return _list.GetEnumerator();
		}

		internal int Count
		{
			get { return _list.Count; }
		}

		#region internal API

		internal void Update()
		{
			_list.Clear();
			C1.Win.C1Report.C1Report rpt = _owner._report;
			if (rpt == null)
				return;
			SectionCollection sections = rpt.Sections;
			GroupCollection groups = rpt.Groups;

			// add Header, PageHeader and GroupHeaders
			this._list.Add(new SectionInfo(sections[SectionTypeEnum.Header]));
			this._list.Add(new SectionInfo(sections[SectionTypeEnum.PageHeader]));
			for (int i = 0; i < groups.Count; i++)
			{
				// Group i's header sits at section index 5 + 2i and its footer at 6 + 2i, so group
				// 1 uses 7 and 8.
				int k = 5 + (i * 2);
				this._list.Add(new SectionInfo(sections[k], groups[i]));
			}

			// add Detail and GroupFooters
			this._list.Add(new SectionInfo(sections[SectionTypeEnum.Detail]));
			// Footers are added innermost first, mirroring the header order.
			for (int i = groups.Count - 1; i >= 0; i--)
			{
				int k = 6 + (i * 2);
				this._list.Add(new SectionInfo(sections[k], groups[i]));
			}

			// add PageFooter and Footer
			this._list.Add(new SectionInfo(sections[SectionTypeEnum.PageFooter]));
			this._list.Add(new SectionInfo(sections[SectionTypeEnum.Footer]));

			// update section rectangles
			ShowRulerFlags rulerDisp = _owner.Ruler.Visible;
			_owner._cyRuler = (rulerDisp & ShowRulerFlags.Horizontal) != 0 ? _owner.ToPixelsY(280) : 0;
			_owner._cxRuler = (rulerDisp & ShowRulerFlags.Vertical) != 0 ? _owner.ToPixelsX(280) : 0;
			Rectangle rcSec = new Rectangle(0, 0, _owner.ToPixelsX(rpt.Layout.Width), 0);
			rcSec.Offset(_owner._cxRuler, _owner._cyRuler);
			int cy = _owner.ToPixelsY(280);
			foreach (SectionInfo si in _list)
			{
				// The first pass starts at the ruler bottom because the height is still 0.
				// Example: ruler 20, caption 20, body 100 gives caption 20–40, body 40–140, next
				// caption 140–160.
				rcSec.Y = rcSec.Bottom;
				rcSec.Height = cy;
				si._rcHeader = rcSec;
				rcSec.Y = rcSec.Bottom;
				rcSec.Height = _owner.ToPixelsY(si.Height);
				si._rc = rcSec;
			}
		}

		#endregion
	}
}
