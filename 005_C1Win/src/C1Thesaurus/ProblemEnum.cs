namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// Problem within the object
	/// </summary>
	public enum ProblemEnum
	{
		/// <summary>
		///  No thes data
		/// </summary>
		NotInThes
	}
}
