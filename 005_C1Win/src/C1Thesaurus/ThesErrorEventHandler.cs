using System.Windows.Forms;
using C1.Win.C1Thesaurus;

namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// Represents the method that will handle an event that is raised when an error gets encountered inside of C1Thesaurus.
	/// </summary>
	public delegate void ThesErrorEventHandler (object sender, ThesErrorEventArgs e);
}
