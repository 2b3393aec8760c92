/*
 * Lists four border styles numbered 0 to 3, from none to light 3D.
 */
using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner.Util
{
	#region enums

	public enum BorderStyleEnum
	{
		None		= 0,
		FixedSingle	= 1,
		Fixed3D		= 2,
		Light3D		= 3
	}

	#endregion enums

}
