using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using Microsoft.Win32;

namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// Keeps track of a rubber band.
	/// </summary>
	internal class Marquee
	{
		#region Fields

		internal C1ReportDesigner _owner;
		/// <summary>
		/// Holds boxed Rectangle values; _bounds is their union and is reset only by SetRect.
		/// </summary>
		internal ArrayList _rects;
		internal Rectangle _bounds;

		#endregion // Fields

		internal Marquee(C1ReportDesigner owner)
		{
			_owner = owner;
			_rects = new ArrayList();
		}

		//-------------------------------------------------------------------------
		#region Object Model

		/// <summary>Gets a <see cref="Rectangle"/> structure that represents the dimensions of the marquee..</summary>
		internal Rectangle Bounds
		{
			get { return _bounds; }
		}

		/// <summary>Gets a normalized <see cref="Rectangle"/> that represents the dimensions of the marquee.</summary>
		internal Rectangle BoundsNormal
		{
			get { return NormalizeRect(_bounds); }
		}

		/// <summary>Initializes the marquee to only a single rectangle.</summary>
		/// <param name="rc">Rectangle to use.</param>
		internal void SetRect(Rectangle rc)
		{
			_rects.Clear();
			_rects.Add(rc);
			_bounds = rc;
		}

		/// <summary>Adds a rectangle to the marquee.</summary>
		/// <param name="rc">Rectangle to add.</param>
		internal void AddRect(Rectangle rc)
		{
			// An empty list must not union with the stale bounds, or an earlier marquee would stay
			// inside the new bounds.
			_bounds = _rects.Count > 0 ? Rectangle.Union(rc, _bounds) : rc;
			_rects.Add(rc);
		}

		/// <summary>Moves the marquee.</summary>
		/// <param name="dx">Amount to move in x direction.</param>
		/// <param name="dy">Amount to move in y direction.</param>
		internal void Offset(int dx, int dy)
		{
			for (int i = 0; i < _rects.Count; i++)
			{
				Rectangle rc = (Rectangle)_rects[i];
				rc.Offset(dx, dy);
				// Rectangle is a value type, so the offset copy must be written back into the
				// list.
				_rects[i] = rc;
			}
			_bounds.Offset(dx, dy);
		}

		/// <summary>Draws the 'marquee' in its current position.</summary>
		internal void Draw()
		{
			Draw(false);
		}
		/// <summary>Draws the 'marquee' in its current position.</summary>
		/// <param name="solid">Determines whether marquee is solid.</param>
		internal void Draw(bool solid)
		{
			using (Graphics g = _owner.CreateGraphics())
			{
				foreach (Rectangle rc in _rects)
				{
					// Rectangles may have negative size while dragging up or left and must be
					// normalized before drawing.
					Rectangle rcNorm = NormalizeRect(rc);
					if (solid)
					{
						g.FillRectangle(Brushes.Black, rcNorm);
					}
					else
					{
						// Drawing one pixel outside keeps the dotted outline from covering the
						// field edges it frames.
						rcNorm.Inflate(1, 1);
						ControlPaint.DrawFocusRectangle(g, rcNorm);
					}
				}
			}
		}
		/// <summary>Erases the marquee from its current position by redrawing 
		/// the affected parts of the window.</summary>
		internal void Erase()
		{
			Rectangle rcNorm = NormalizeRect(_bounds);
			// A zero-size marquee has nothing drawn, so no repaint is requested.
			if (rcNorm.Width > 0 || rcNorm.Height > 0)
			{
				// make region a little bigger to accomdate antialising
				const int FudgeFactor = 3;
				rcNorm.Inflate(FudgeFactor, FudgeFactor);

				// schedule the redraw
				_owner.Invalidate(rcNorm);
				// Repainting at once clears the old marquee before the next Draw paints over it.
				_owner.Update();
			}
		}

		private static Rectangle NormalizeRect(Rectangle rc)
		{
			if (rc.Width < 0)
			{
				// Example: X 50, Width -20 becomes X 30, Width 20.
				rc.X += rc.Width;
				rc.Width = -rc.Width;
			}
			if (rc.Height < 0)
			{
				rc.Y += rc.Height;
				rc.Height = -rc.Height;
			}
			return rc;
		}
		#endregion // Object Model
	}
}
