namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// Errors used in the thesaurus object
	/// </summary>
	public enum ErrorTypeEnum
	{
		/// <summary>
		///  No error exists.
		/// </summary>
		NoErrors,
        /// <summary>
        /// The file could not be found.
        /// </summary>
        CanNotFindFile,
		/// <summary>
		///  The file wasn't able to open.
		/// </summary>
		CanNotOpenFile,
		/// <summary>
		///  The file is invalid.
		/// </summary>
		InvalidFile,
		/// <summary>
		///  The file is the wrong version.
		/// </summary>
		WrongFileVersion
	}
}
