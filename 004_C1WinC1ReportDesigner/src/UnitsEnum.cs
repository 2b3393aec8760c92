using C1.Win.C1Report;

namespace C1.Win.C1ReportDesigner
{
	#region GridUnitsEnum

	/// <summary>
	/// Specifies the measurement units used by the report designer and its grid.
	/// </summary>
	public enum GridUnitsEnum
	{
		/// <summary>
		/// Grid units are determined from the current measurement mode (Inches or Millimeters).
		/// </summary>
		Auto,
		/// <summary>
		/// Grid units are expressed in millimeters.
		/// </summary>
		Metric,
		/// <summary>
		/// Grid units are expressed in inches.
		/// </summary>
		English
	};

	#endregion GridUnitsEnum

	#region AutoAdjustEnum

	/// <summary>
	/// Specifies which area(s) of the report should be adjusted when changing measurement mode.
	/// </summary>
	public enum AutoAdjustEnum
	{
		/// <summary>
		/// Measurement units only apply to the grid, not to the report dimensions.
		/// </summary>
		None,
		/// <summary>
		/// Changing the measurement mode changes the report width, but not the section heights.
		/// </summary>
		ReportWidth,
		/// <summary>
		/// Changing the measurement mode changes the section heights, but not the report width.
		/// </summary>
		SectionHeight,
		/// <summary>
		/// Changing the measurement mode changes both the report width and the section heights.
		/// </summary>
		Both
	};

	#endregion AutoAdjustEnum
}
