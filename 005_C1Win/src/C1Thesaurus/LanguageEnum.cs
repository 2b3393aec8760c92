namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// Language enumeration
	/// </summary>
	public enum LanguageEnum 
	{
		/// <summary>
		///  Englsih language
		/// </summary>
		LangEnglish,

		/// <summary>
		///  Spanish Language
		/// </summary>
		LangSpanish,

		/// <summary>
		///  German Language
		/// </summary>
		LangGerman,

		/// <summary>
		///  French Language
		/// </summary>
		LangFrench,

        /// <summary>
        /// Italian Language
        /// </summary>
        LangItalian,

        /// <summary>
        /// Dutch Language
        /// </summary>
        LangDutch,

        /// <summary>
        /// Swedish Language
        /// </summary>
        LangSwedish,

        /// <summary>
        /// Norwegian Language
        /// </summary>
        LangNorway,

        /// <summary>
        /// Icelandic Language
        /// </summary>
        LangIceland
    }
}
