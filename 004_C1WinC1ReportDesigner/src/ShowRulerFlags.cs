using System;
using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	#region ShowRulerFlags enum

	/// <summary>
	/// Specifies which rulers should be visible on the design surface.
	/// </summary>
	[System.Flags]
	public enum ShowRulerFlags
	{
		/// <summary>
		/// Bit flags; Both is Horizontal | Vertical, and the layout tests each bit on its own.
		/// </summary>
		None		= 0x00,
		Horizontal	= 0x01,
		Vertical	= 0x02,
		Both		= 0x03
	}

	#endregion ShowRulerFlags enum
}
