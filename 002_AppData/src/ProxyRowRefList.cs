using System.Collections;

using App.Data;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// This class extends from ArrayList and provides notification responses.
	/// It should only hold objects of type ProxyRowRef. 
	/// It offers a search function that compares the working rowset proxy and the target row.
	/// </summary>
	internal class ProxyRowRefList: ArrayList
	{
		internal void AddFor(BoundView view, DataItem row, int rowNumber)
		{
			this.Add(new ProxyRowRef(view, row, rowNumber));
		}

		/// <summary>
		/// Only the first entry for the view is removed; any further entries stay.
		/// </summary>
		internal void RemoveFor(BoundView view)
		{
			for(int i = 0; i < this.Count; i++)
			{
				ProxyRowRef target = ((ProxyRowRef)this[i]);
				if(target.ProxyRowset == view)
				{
					this.RemoveAt(i);
					return;
				}
			}
		}

		internal void NotifyAll(System.ComponentModel.ListChangedType changeType)
		{
			// Works on a snapshot; a handler may remove entries, so each is checked to be still
			// present before it is notified.
			object[] temp = ToArray();
			for(int i = 0; i < temp.Length; i++)
			{
				ProxyRowRef target = (ProxyRowRef)temp[i];
				if(Contains(target))
					target.NotifyChange(changeType);
			}
			
		}
	}
}
