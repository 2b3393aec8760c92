/*
 * Tracks in IsDirty whether the list changed through Add, Remove, RemoveAt, the indexer setter or
 * a Clear of a non-empty list; callers reset the flag by setting IsDirty.
 */
using System.Collections;

namespace C1.Win.C1ReportDesigner
{
	internal class ArrayListChecked : ArrayList
	{
		bool _isDirty = false;

		public bool IsDirty
		{
			get { return _isDirty; }
			set { _isDirty = value; }
		}

		public override void Clear()
		{
			// Clearing an already empty list leaves the flag unchanged.
			if (this.Count > 0)
				_isDirty = true;
			base.Clear ();
		}

		public override int Add(object value)
		{
			_isDirty = true;
			return base.Add (value);
		}

		public override void Remove(object value)
		{
			// The flag is set even when value is not in the list and nothing is removed.
			_isDirty = true;
			base.Remove (value);
		}

		public override void RemoveAt(int index)
		{
			_isDirty = true;
			base.RemoveAt (index);
		}
		public override object this[int index]
		{
			get { return base [index]; }
			set
			{
				_isDirty = true;
				base [index] = value;
			}
		}
	}
}
