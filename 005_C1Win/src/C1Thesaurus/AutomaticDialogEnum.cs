using System;
using C1.Win.C1Thesaurus;
namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// AutomaticDialog Dialog Library Type
	/// </summary>
	public enum AutomaticDialogEnum
	{
		/// <summary>
		/// No Automatic Dialog Used
		/// </summary>
		NoDialog = 0,

		/// <summary>
		/// English Automatic Dialog Used
		/// </summary>
		EnglishDialog = 1, 

		/// <summary>
		/// Spanish Automatic Dialog Used
		/// </summary>
		SpanishDialog = 2, 

		/// <summary>
		/// German Automatic Dialog Used
		/// </summary>
		GermanDialog = 3, 

		/// <summary>
		/// French Automatic Dialog Used
		/// </summary>
		FrenchDialog = 4
	}
}
