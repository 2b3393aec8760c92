using System.Windows.Forms;

namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// Represents the method that will handle an event that is raised when a word is detected that is currently badly spelled.
	/// </summary>
	public delegate void BadWordEventHandler(object sender, NotFoundEventArgs e);
}
