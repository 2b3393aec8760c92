using System;
using System.Drawing;

using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// Specifies flags indicating what part of a report or group was passed in a hit test.
	/// </summary>
	public struct HitTestInfo
	{
		//-------------------------------------------------------------------------
		#region Properties and Fields

		internal const int EDGE_TOLERANCE  = 4;

		/// <summary>
		/// Fields keep their defaults when a test returns early, so _code, _sec and _fld describe
		/// only the checks that ran; -1 in _sec or _fld means none, which TestPoint sets itself.
		/// </summary>
		C1ReportDesigner _owner;
		internal Point _pt;
		internal HitCodeEnum _code;
		internal HitHandleFlags _hdl;
		internal int _sec;
		internal int _fld;
		internal bool _hdr;

		/// <summary>Gets the <see cref="HitCodeEnum"/> detected where the test was done.</summary>
		public HitCodeEnum Code { get { return _code; } }

		/// <summary>The <see cref="HitHandleFlags"/> indicate where handles are to be shown when a <see cref="Field"/> is selected.</summary>
		public HitHandleFlags HitHandleFlags {	get	{ return _hdl; } }

		/// <summary>Gets the X coordinate where this hit test was done.</summary>
		public int X { get { return _pt.X; } }

		/// <summary>Gets the Y coordinate where this hit test was done.</summary>
		public int Y { get { return _pt.Y; } }
		
		/// <summary>Gets the <see cref="Field"/> where this hit test was done.</summary>
		public C1.Win.C1Report.Field Field
		{
			get
			{
				// Either index being negative means no field was hit, so a section hit or an empty
				// hit yields null rather than an out-of-range lookup.
				if (_sec < 0 || _fld < 0)
					return null;
				C1.Win.C1Report.Section section = SI(_sec)._section;
				return section.Fields[_fld];
			}
        }

		/// <summary>Gets  the <see cref="Section"/> where this hit test was done.</summary>
		public C1.Win.C1Report.Section Section
		{
			get
			{
				int type = SectionType;
				// Sections are looked up by type, not by cache position, because the cache may
				// skip sections the report does not show.
				return  type >= 0 ? _owner._report.Sections[type] : null;
			}
		}
		#endregion // Properties and Fields

		//-------------------------------------------------------------------------
		#region Implementation

		/// <summary>Runs a hit test on the owner at the given point.</summary>
		internal HitTestInfo(C1ReportDesigner owner, int x, int y)
		{
			_owner = owner;
			_pt = Point.Empty;
			_code = HitCodeEnum.Nowhere;
			_hdl = HitHandleFlags.None;
			_hdr = false;
			_sec = _fld = -1;
			TestPoint(x, y);
		}

		/// <summary>Test the specified point for hits.</summary>
		/// <param name="x">X coordinate of point to test.</param>
		/// <param name="y">Y coordinate of point to test.</param>
		internal void TestPoint(int x, int y)
		{
			// save default values
			_pt.X = x;
			_pt.Y = y;
			_sec = -1;
			_fld = -1;

			// no report (shouldn't happen in designer) -> no hits
			if (_owner._report == null)
				return;

			// in horizontal ruler
			if (y < _owner._cyRuler)
			{
				// The ruler corner to the left of the horizontal ruler gives no hit code at all.
				if (x >= _owner._cxRuler)
				{
					_code = HitCodeEnum.RulerHorz;
				}
				return;
			}

			// report has no sections -> no hits to sections
			if (_owner._report.Sections.Count == 0)
				return;

			// find section
			HitTestInfoSection();

			// in vertical ruler
			if (x < _owner._cxRuler)
			{
				// This comes after the section search so a vertical ruler hit still carries the
				// section on that row.
				_code = HitCodeEnum.RulerVert;
				return;
			}

			// get right edge of report
			int rightEdge = SI(0)._rc.Right + _owner.ScrollPosition.X;

			// with several columns, sections other than the detail span all of them
			if (_owner._cols > 1 && _sec >= 0)
			{
				C1.Win.C1Report.Section section = SI(_sec)._section;
				if (section.Type != SectionTypeEnum.Detail)
					rightEdge += (_owner._cols - 1) * SI(0)._rc.Width;
			}

			// on the right edge of the report?
			if (x > rightEdge - 2 && Math.Abs(x - rightEdge) < EDGE_TOLERANCE)
			{
				// The edge is only accepted from 1 pixel left of it to 3 pixels right of it, so a
				// click just inside a field near the edge still reaches the field test.
				_code = _hdr ? HitCodeEnum.SectionHdrRight : HitCodeEnum.EdgeRight;
				return;
			}

			// everywhere else means no hits
			if (x > rightEdge)
			{
				if (_hdr)
				{
					_code = HitCodeEnum.SectionHdr;
					return;
				}
				_code = HitCodeEnum.Empty;
				// Clearing the section keeps Section and Field null for clicks beyond the page
				// body.
				_sec  = -1;
				return;
			}

			// on the bottom edge of report?
			int sections = _owner._sectionCache.Count;
			int bottomEdge = SI(sections - 1)._rc.Bottom + _owner.ScrollPosition.Y;
			if (y > bottomEdge)
			{
				if (Math.Abs(y - bottomEdge) < EDGE_TOLERANCE)
				{
					// Below every section, the bottom-edge hit belongs to the last section so
					// dragging it grows that section.
					_sec = sections - 1;
					_code = HitCodeEnum.EdgeBottom;
					return;
				}
				_code = HitCodeEnum.Empty;
				return;
			}

			// on the bottom of a section near the bottom edge?
			if (_sec >= 0)
			{
				bottomEdge = SI(_sec)._rc.Bottom + _owner.ScrollPosition.Y;
				if (Math.Abs(y - bottomEdge) < EDGE_TOLERANCE)
				{
					_code = HitCodeEnum.EdgeBottom;
					return;
				}
			}

            // bottom of previous section if over section header?
            if (_sec > 0 && _hdr)
            {
                // A header's top line is also the previous section's bottom, so that edge goes to
                // the previous section.
                bottomEdge = SI(_sec - 1)._rc.Bottom + _owner.ScrollPosition.Y;
                if (Math.Abs(y - bottomEdge) < EDGE_TOLERANCE)
                {
                    _code = HitCodeEnum.EdgeBottom;
                    _sec--;
                    return;
                }
            }

            // over section header?
            if (_sec >= 0 && _hdr)
			{
				// assume this is the hit we want
				x -= _owner._cxRuler;
				_code = HitCodeEnum.SectionHdr;
				return;
			}

			// over section?
			if (_sec >= 0 && _owner._createFieldInfo != null)
			{
				// While a field is being created, the whole section counts as a target and fields
				// under the mouse are ignored.
				_code = HitCodeEnum.Section;
				return;
			}

			// over section?
			if (_sec >= 0 && !_hdr)
			{
				// get section and fields
				C1.Win.C1Report.Section section = SI(_sec)._section;
				C1.Win.C1Report.FieldCollection fields = section.Fields;
				// Only the last field in the selection shows resize handles, so only it can give a
				// resize hit.
				long cntSel = _owner._selection.Count;

				// find the first field containing the mouse point
				System.Drawing.Rectangle rcResult = new Rectangle();
				int fldResult = -1;
				for (int i = 0; i < fields.Count; i++)
				{
					// check whether the point is in this field
					Field fld = fields[i];
					Rectangle rc = _owner.GetFieldRect(fld, true);
					const int SizingEdge = 3;
					// Inflating by the handle reach lets a click just outside a field still grab
					// its edge.
					rc.Inflate(SizingEdge, SizingEdge);
					if (rc.Contains(_pt))
					{
						// check that the point is on the resizing edge of last field selected
						if (cntSel > 0 && _owner._selection.IndexOf(fld) == cntSel - 1)
						{
							// look for handles where the mouse was clicked
							HitHandleFlags hdl = HitHandleFlags.None;
							// Undoes the inflation so the handle checks measure from the field's
							// true border.
							rc.Inflate(-SizingEdge, -SizingEdge);
							// Left, right and center are exclusive so only one horizontal handle
							// is chosen; the same holds for the vertical axis below.
							if (Math.Abs(x - rc.Left) < SizingEdge) hdl |= HitHandleFlags.Left;
							else if (Math.Abs(x - rc.Right) < SizingEdge) hdl |= HitHandleFlags.Right;
							else if (Math.Abs(x - (rc.Left + rc.Width / 2)) < SizingEdge) hdl |= HitHandleFlags.Center;
							if (Math.Abs(y - rc.Top) < SizingEdge) hdl |= HitHandleFlags.Top;
							else if (Math.Abs(y - rc.Bottom) < SizingEdge) hdl |= HitHandleFlags.Bottom;
							else if (Math.Abs(y - (rc.Top + rc.Height / 2)) < SizingEdge) hdl |= HitHandleFlags.CenterV;

							// if mouse is over a resizing edge, this is a resizing hit (the centre is no handle)
							if ((hdl & HitHandleFlags.Horz) != 0 && (hdl & HitHandleFlags.Vert) != 0 &&
								hdl != (HitHandleFlags.Center | HitHandleFlags.CenterV))
							{
								_code = HitCodeEnum.Field;
								_fld  = i;
								_hdl  = hdl;
								return;
							}
						}

						// keep looking for a hit
						// keep the first field when two are overlapped, if they are the same size
						// (e.g. to get a line hit when there's a larger field overlapping, line was created first)
						if (fldResult < 0 || rc.Width < rcResult.Width || rc.Height < rcResult.Height)
						{
							rcResult = rc;
							fldResult = i;
						}
					}
				}

				// got a field?
				_code =  fldResult >= 0 ? HitCodeEnum.Field : HitCodeEnum.Section;
				_fld  = fldResult;
				return;
			}
		}

		/// <summary>Finds the section (and whether its header) at the tested point.</summary>
		internal void HitTestInfoSection()
		{
			// make position is relative to sections origin
			int y = _pt.Y - _owner.ScrollPosition.Y;

			// loop through the sections looking for a hit
			for (int i = 0; i < _owner._sectionCache.Count; i++)
			{
				// check for section header
				if (SI(i)._rcHeader.Height != 0 && y >= SI(i)._rcHeader.Top)
				{
					// in section header?
					if (y <= SI(i)._rcHeader.Bottom)
					{
						_hdr = true;
						_sec = i;
						return;
					}

					// in section canvas?
					if (y <= SI(i)._rc.Bottom)
					{
						// _hdr stays false here, marking a hit in the section body rather than its
						// header.
						_sec = i;
						return;
					}
				}
			}

			// not in a section
		}

		/// <summary>Snap to grid if enabled.</summary>
		internal void SnapToGrid()
		{
			// The grid may move the point, so X and Y afterwards report the snapped position.
			_pt = _owner._grid.SnapToGrid(this);
		}

		internal int SectionType
		{
			get	{ return _sec < 0 ? -1 : (int)SI(_sec)._section.Type; }
		}

		internal SectionInfo SI(int index) { return _owner._sectionCache[index]; }
		#endregion // Implementation
	}
}
