namespace App.Data
{
	/// <summary>
	/// An editable object that can be asked, before a change, whether it may be modified.
	/// </summary>
	public interface IC1EditableObject
	{
		void RequestModification();
	}
}
