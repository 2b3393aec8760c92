/*
 * Orders fields by their rectangles from the owning designer: top edge first, then left edge.
 */
using System.Collections;
using System.Drawing;
using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	internal class FieldComparer : IComparer
	{
		C1ReportDesigner _owner;


		internal FieldComparer(C1ReportDesigner owner)
		{
			_owner = owner;
		}

		#region IComparer Members

		public int Compare(object f1, object f2)
		{
			Rectangle rc1 = _owner.GetFieldRect((Field)f1, true);
			Rectangle rc2 = _owner.GetFieldRect((Field)f2, true);

			// Example: tops 10 and 10 with lefts 40 and 25 gives 15, so f2 sorts first.
			int diff = rc1.Top - rc2.Top;
			if (diff != 0)
				return diff;
			return rc1.Left - rc2.Left;
		}

		#endregion

	}
}
