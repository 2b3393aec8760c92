using System;
using System.Globalization;

namespace App.Data
{
	/// <summary>
	/// The key values of a row, compared value by value to order and match rows of a cache.
	/// Null sorts first; strings compare by the rowset's culture and case sensitivity.
	/// </summary>
	internal class KeyValue : IComparable
	{
		private object[] values;
		private bool[] descending;
		private CultureInfo culture;
		private bool caseSensitive;

		internal KeyValue(DataItem item, FieldDefinition[] columns)
			: this(ReadValues(item, columns), item.Rowset)
		{
		}

		internal KeyValue(object[] values, Rowset rowset)
		{
			this.values = values == null ? new object[0] : values;
			descending = new bool[this.values.Length];
			culture = rowset.Culture == null ? CultureInfo.InvariantCulture : rowset.Culture;
			caseSensitive = rowset.CaseSensitive;
		}

		private static object[] ReadValues(DataItem item, FieldDefinition[] columns)
		{
			object[] values = new object[columns == null ? 0 : columns.Length];
			for (int i = 0; i < values.Length; i++)
				values[i] = columns[i].InternalGet(item, false, DataRowVersionEnum.Current, true, true);
			return values;
		}

		/// <summary>
		/// Takes the directions of the sort expression ("A, B DESC"), one per value in order:
		/// a part ending in DESC makes its value compare in reverse.
		/// </summary>
		internal void sort(string sortOrder)
		{
			if (sortOrder == null)
				return;
			string[] parts = sortOrder.Split(',');
			for (int i = 0; i < parts.Length && i < descending.Length; i++)
				descending[i] = parts[i].Trim().ToUpper(CultureInfo.InvariantCulture).EndsWith(" DESC");
		}

		public int CompareTo(object obj)
		{
			KeyValue other = (KeyValue)obj;
			if (other == null)
				return 1;
			int count = Math.Min(values.Length, other.values.Length);
			for (int i = 0; i < count; i++)
			{
				int result = Compare(values[i], other.values[i]);
				if (result != 0)
					return descending[i] ? -result : result;
			}
			return values.Length.CompareTo(other.values.Length);
		}

		private int Compare(object a, object b)
		{
			bool aNull = ExpressionUtil.IsNull(a), bNull = ExpressionUtil.IsNull(b);
			if (aNull || bNull)
				return aNull == bNull ? 0 : (aNull ? -1 : 1);
			if (a is string && b is string)
				return string.Compare((string)a, (string)b, !caseSensitive, culture);
			return ((IComparable)a).CompareTo(b);
		}
	}
}
