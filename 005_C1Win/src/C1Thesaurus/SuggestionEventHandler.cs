using System.Windows.Forms;

namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// Represents the method that will handle an event that is raised when a suggestion for a given word is ready to be passed back to the application.
	/// </summary>
    public delegate void SuggestionEventHandler(object sender, SuggestionEventArgs e);
}
