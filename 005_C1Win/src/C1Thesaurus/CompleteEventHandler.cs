namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// Represents the method that will handle an event that is raised when the evaluation of spelling has been completed.
	/// </summary>
	public delegate void CompleteEventHandler(object sender, CompleteEventArgs e);
}
