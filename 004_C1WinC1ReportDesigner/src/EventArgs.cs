using C1.Win.C1Report;
using C1.Win.C1ReportDesigner.Util;
using TD = C1.Win.C1Report.TraceDetail;
using TC = C1.Win.C1Report.TraceCategory;

namespace C1.Win.C1ReportDesigner
{
	#region ResizeFieldSection

	/// <summary>
	/// The event delegate sent by the ResizeFieldSection event.
	/// </summary>
	public delegate void ResizeFieldSectionEventHandler(object sender, ResizeFieldSectionEventArgs e);

	#endregion ResizeFieldSection

	#region CreateField

	/// <summary>
	/// The event delegate sent by the CreateField event.
	/// </summary>
	public delegate void CreateFieldEventHandler(object sender, CreateFieldEventArgs e);

	#endregion CreateField

	#region DeleteField

	/// <summary>
	/// The event delegate fired by the DeleteField event.
	/// </summary>
	public delegate void DeleteFieldEventHandler(object sender, DeleteFieldEventArgs e);

	#endregion DeleteField

	#region MoveCopyFields

	/// <summary>
	/// The event delegate sent by the MoveCopyFields event.
	/// </summary>
	public delegate void MoveCopyFieldsEventHandler(object sender, MoveCopyFieldsEventArgs e);

	#endregion

	#region RenderField

	/// <summary>
	/// The event delegate sent by the RenderField event.
	/// </summary>
	public delegate void RenderFieldEventHandler(object sender, RenderFieldEventArgs e);

	#endregion RenderField

	#region RenderSectionHeader

	/// <summary>
	/// The event delegate sent by the RenderSectionHeader event.
	/// </summary>
	public delegate void RenderSectionHeaderEventHandler(object sender, RenderSectionHeaderEventArgs e);

	#endregion RenderSectionHeader


}
