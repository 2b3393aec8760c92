namespace App.Data.InternalImpl
{
	/// <summary>
	/// The pools of data sessions a schema component may share with the components it serves
	/// (an express connection hands its own to its schema component). Nothing in the layer draws
	/// sessions from it yet.
	/// </summary>
	public class DiagramSessionPools
	{
	}
}
