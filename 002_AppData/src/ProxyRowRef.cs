using App.Data;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// This class contains information concerning notification of 
	///		each individual data bindings likely tie to arbitrary data table behind.
	/// </summary>
	internal class ProxyRowRef
	{
		//fields
		//---------------------------
		BoundView proxyRowset;	//the working rowset as proxy the real structure
		DataItem row;	//which row in the rowset bound
		/// <summary>
		/// The row's position in the proxy rowset, fixed when the entry is made; it is not updated
		/// if rows move later.
		/// </summary>
		int rowNumber;		//which row number in the (proxy) rowset bound

		//functions
		//---------------------------
		internal ProxyRowRef(BoundView proxyRowset, DataItem row, int rowNoInProxy)
		{
			this.proxyRowset = proxyRowset;
			this.row = row;
			rowNumber = rowNoInProxy;
		}

		internal void NotifyChange(System.ComponentModel.ListChangedType changeType)
		{
			//notify the specified type of event
			proxyRowset.FireChangeNotification(changeType, rowNumber);
		}

		//properties
		//---------------------------
		internal BoundView ProxyRowset
		{
			get
			{
				return proxyRowset;
			}
		}

		internal int RowNumber
		{
			get
			{
				return rowNumber;
			}
		}
	}
}
