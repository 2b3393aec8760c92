namespace App.Data.InternalImpl
{
	/// <summary>
	/// A rowset as seen from outside the layer: its storage table and the rowset that owns that storage.
	/// </summary>
	public interface IInternalRowset
	{
		System.Data.DataTable Storage { get; }
		IInternalRowset StorageRowset { get; }
	}
}
