using System;

namespace App.Data
{
	/// <summary>
	/// The key values of a row, compared value by value to order and match rows of a cache.
	/// </summary>
	internal class KeyValue : IComparable
	{
		private object[] values;

		internal KeyValue(DataItem item, FieldDefinition[] columns)
		{
			throw new NotImplementedException();
		}

		internal KeyValue(object[] values, Rowset rowset)
		{
			throw new NotImplementedException();
		}

		/// <summary>Puts the values in the order the sort expression gives.</summary>
		internal void sort(string sortOrder)
		{
			throw new NotImplementedException();
		}

		public int CompareTo(object obj)
		{
			throw new NotImplementedException();
		}
	}
}
