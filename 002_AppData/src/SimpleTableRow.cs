using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// Represents a data item (item of a data table).
	/// </summary>
	public class SimpleTableRow : DataItem
	{
		internal SimpleTableRow(Rowset rowset, StorageRow storageRow, C1DataRow userRowObj) : base(rowset, storageRow, userRowObj)
		{}
	}
}
