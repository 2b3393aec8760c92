using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	#region SelectCmds

	/// <summary>
	/// Specifies the selection commands used when programmatically changing the selection.
	/// </summary>
	internal enum SelectCmd
	{
		/// <summary>
		/// How a selection change treats the target: add it, remove it or flip it.
		/// </summary>
		Select,
		Deselect,
		Toggle,
	}
	#endregion SelectCmds
}
