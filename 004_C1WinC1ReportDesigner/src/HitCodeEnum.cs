namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// The HitCodeEnum enumeration specifies which HitCode should be selected by the <see cref="C1ReportDesigner.HitTest" > method.
	/// </summary>
	public enum HitCodeEnum
	{
		/// <summary>
		/// Not a hit.
		/// </summary>
		Nowhere,

		/// <summary>
		/// Sets Empty HitCode.
		/// </summary>
		Empty,

		/// <summary>
		/// Sets RulerHorz HitCode.
		/// </summary>
		RulerHorz,

		/// <summary>
		/// Sets RulerVert HitCode.
		/// </summary>
		RulerVert,

		/// <summary>
		/// Sets EdgeRight HitCode.
		/// </summary>
		EdgeRight,

		/// <summary>
		/// Sets EdgeBottom HitCode.
		/// </summary>
		EdgeBottom,

		/// <summary>
		/// Sets SectionHdr HitCode.
		/// </summary>
		SectionHdr,

		/// <summary>
		/// Sets SectionHdrRight HitCode (the right edge of the report on a section header).
		/// </summary>
		SectionHdrRight,

		/// <summary>
		/// Sets SectionBox HitCode.
		/// </summary>
		SectionBox,

		/// <summary>
		/// Sets SortBox HitCode.
		/// </summary>
		SortBox,

		/// <summary>
		/// Sets Section HitCode.
		/// </summary>
		Section,

		/// <summary>
		/// Sets Field HitCode.
		/// </summary>
		Field
	}
}
