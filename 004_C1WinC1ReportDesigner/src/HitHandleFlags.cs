using System;

namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// The HitHandleFlags enumeration specifies which flags should be selected by the <see cref="C1ReportDesigner.HitTest" > method.
	/// </summary>
	[Flags]
	public enum HitHandleFlags
	{
		/// <summary>
		/// Don't select any flags.
		/// </summary>
		None = 0x0000,

		/// <summary>
		/// Sets the Left flag.
		/// </summary>
		Left = 0x0001,

		/// <summary>
		/// Sets the Center flag.
		/// </summary>
		Center = 0x0002,

		/// <summary>
		/// Sets the Right flag.
		/// </summary>
		Right = 0x0004,

		/// <summary>
		/// Sets the Horz flag.
		/// </summary>
		Horz = 0x0007,

		/// <summary>
		/// Sets the Top flag.
		/// </summary>
		Top = 0x0008,

		/// <summary>
		/// Sets the CenterV flag.
		/// </summary>
		CenterV = 0x0010,

		/// <summary>
		/// Sets the Bottom flag.
		/// </summary>
		Bottom = 0x0020,

		/// <summary>
		/// Sets the Vert flag.
		/// </summary>
		Vert = 0x0038,
	}
}
