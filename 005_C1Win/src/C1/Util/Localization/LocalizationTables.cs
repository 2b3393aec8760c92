/*
 * Fills caller-supplied hashtables with localization entries in which every key maps to the same
 * text, and skips the fill entirely when the culture name begins with "en". LoadStrings reads the
 * current culture's name and passes it to LoadStringsForCulture. That method adds property
 * descriptions, property categories, messages, and a nested table of dialog strings stored under
 * one key in the groups table. Many keys are the same texts used in C1Thesaurus's Description and
 * Category attributes and Localizer.GetString calls. Hashtable.Add rejects a key that is already
 * present, so filling the same tables a second time throws ArgumentException.
 */
using C1.Util.Localization;
using System.Collections;
namespace C1.Util.Localization
{
	/// <summary>
	/// Fills the localization string tables.
	/// </summary>
	internal class LocalizationTables
	{
		internal static void LoadStrings(Hashtable descriptions, Hashtable categories, Hashtable messages, Hashtable groups)
		{
			// The current culture name decides everything; for example "de-DE" fills the tables,
			// while "en-US" leaves them untouched.
			LoadStringsForCulture(descriptions, categories, messages, groups, System.Globalization.CultureInfo.CurrentCulture.Name);
		}
		internal static void LoadStringsForCulture(Hashtable descriptions, Hashtable categories, Hashtable messages, Hashtable groups, string strCarrentCultureName)
		{
			// English cultures return before any Add, so the tables stay empty. The invariant
			// culture's empty name does not start with "en", so it loads every entry. A null name
			// throws NullReferenceException here.
			if(strCarrentCultureName.StartsWith("en")) return;

			#region normal description
			// Each key repeats a Description attribute text word for word, and the value is that
			// same text, so a lookup here gives back the English text unchanged.
			descriptions.Add("Fired after each synonym is added to the Synonym collection.", "Fired after each synonym is added to the Synonym collection.");
			descriptions.Add("Fired after the thesaurus check is performed.", "Fired after the thesaurus check is performed.");
			descriptions.Add("Fired to indicate that the user pressed the Replace button on the synonym dialog box.", "Fired to indicate that the user pressed the Replace button on the synonym dialog box.");
			descriptions.Add("Fired when an error was occured", "Fired when an error was occured");
			descriptions.Add("Fired when the Help button on the synonym dialog box is clicked.", "Fired when the Help button on the synonym dialog box is clicked.");
			descriptions.Add("Fired when the Options button on the synonym dialog box is clicked.", "Fired when the Options button on the synonym dialog box is clicked.");
			descriptions.Add("Fired when the word being checked is not found in the main thesaurus file.", "Fired when the word being checked is not found in the main thesaurus file.");
			descriptions.Add("Returns the code of the last error that occurred on the control.", "Returns the code of the last error that occurred on the control.");
			descriptions.Add("Returns the language of the words in the current main thesaurus file.", "Returns the language of the words in the current main thesaurus file.");
			descriptions.Add("Returns the synonym chosen as a replacement for the CheckWord method following a thesaurus check.", "Returns the synonym chosen as a replacement for the CheckWord method following a thesaurus check.");
			descriptions.Add("Returns the synonym collection found for the word.", "Returns the synonym collection found for the word.");
			descriptions.Add("Returns the version the current main thesaurus file.", "Returns the version the current main thesaurus file.");
			descriptions.Add("Sets a word to be looked up in the thesaurus.", "Sets a word to be looked up in the thesaurus.");
			descriptions.Add("Sets or returns if the Help button is visible on the synonym dialog box.", "Sets or returns if the Help button is visible on the synonym dialog box.");
			descriptions.Add("Sets or returns if the Option button is visible on the synonym dialog box.", "Sets or returns if the Option button is visible on the synonym dialog box.");
			descriptions.Add("Sets or returns the caption of the Option button on the synonym dialog box.", "Sets or returns the caption of the Option button on the synonym dialog box.");
			descriptions.Add("Sets or returns the fully qualified filename of the main thesaurus file.", "Sets or returns the fully qualified filename of the main thesaurus file.");
			descriptions.Add("Sets or returns the title, font and location of the synonym dialog box.", "Sets or returns the title, font and location of the synonym dialog box.");
			descriptions.Add("Sets or returns whether the synonym dialog box will be used and the language that should be used to display it.", "Sets or returns whether the synonym dialog box will be used and the language that should be used to display it.");
			#endregion

			#region normal category
			// These two keys match the Category attribute values on the C1Thesaurus properties.
			categories.Add("Dialog", "Dialog");
			categories.Add("Misc", "Misc");
			#endregion

			#region normal message
			// The error texts below match the strings ErrorHandler passes to Localizer.GetString
			// for each ErrorTypeEnum case.
			messages.Add("(No Synonyms)", "(No Synonyms)");
			messages.Add("About VelteNor C1Thesaurus...", "About VelteNor C1Thesaurus...");
			messages.Add("Cannot open thesaurus file.", "Cannot open thesaurus file.");
			messages.Add("Invalid thesaurus file.", "Invalid thesaurus file.");
			messages.Add("Options...", "Options...");
			messages.Add("Thesaurus", "Thesaurus");
			messages.Add("Thesaurus file not found.", "Thesaurus file not found.");
			messages.Add("Wrong thesaurus version.", "Wrong thesaurus version.");

			#endregion

			#region group
			// The dialog's strings go into their own table, stored in groups under the key
			// "AutoDlg".
			Hashtable dialog = new Hashtable();
			dialog.Add("&Cancel", "&Cancel");
			dialog.Add("&Help", "&Help");
			dialog.Add("&Options...", "&Options...");
			dialog.Add("&Replace", "&Replace");
			dialog.Add("Change &To:", "Change &To:");
			dialog.Add("comboBox1", "comboBox1");
			dialog.Add("Looked Up:", "Looked Up:");
			dialog.Add("Synonyms:", "Synonyms:");
			// "Thesaurus" is also a key in the messages table; that does not clash because each is
			// a separate Hashtable.
			dialog.Add("Thesaurus", "Thesaurus");
			// The groups table holds the dialog Hashtable itself rather than its entries, so
			// reaching these strings takes a lookup of "AutoDlg" first and then a search of the
			// inner table.
			groups.Add("AutoDlg", dialog);
			#endregion
		}
	}

}
