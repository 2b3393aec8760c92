using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Collections.Specialized;
using C1.Win.C1Spell;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using C1.Util.Localization;

namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// C1Thesaurus provides users with a quick way to lookup synonyms for the words in their text. 
	/// </summary>
	[ToolboxItem(true), Designer(typeof(C1ThesaurusDesigner)), ToolboxBitmap(typeof(C1.Win.C1Thesaurus.C1Thesaurus)), ComVisible(true)]
	[LicenseProviderAttribute(typeof (ProviderInfo))]
	public class C1Thesaurus : System.ComponentModel.Component
	{
		private System.ComponentModel.Container components = null;
		private System.ComponentModel.License license = null;

		/// <summary>
		/// Captured once during construction, so this holds the assembly whose code called the
		/// constructor, not whoever later calls GetCallingAssembly.
		/// </summary>
		private Assembly callingAssembly = Assembly.GetCallingAssembly();
		/// <summary>
		/// Returns the assembly for the calling code.
		/// </summary>
		/// <returns>A <see cref="System.Reflection.Assembly"/> object which representing the calling code</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public virtual Assembly GetCallingAssembly()
		{
			return callingAssembly;
		}

		private ThesaurusEngine thesaurusEngine;
		private string strMainThesFile;
		private string strMainThesFileWithPath;
		private bool blnIsMainThesFileLoaded;
		internal StringCollection synonymList;
		internal int synonymCount;
		internal string checkedWord;
		internal string replacementWord;
		private LanguageEnum thesLanguage;
		private int thesVersion;
		internal bool cancelled;
		internal ErrorTypeEnum lastError;
		private Font uiFont;
		internal string optionCaption;
		private bool blnOptionBtnVisible;
		private bool blnHelpBtnVisible;
		private AutomaticDialogEnum autoDlgLanguage;
		private ThesaurusForm autoDialog;
		private C1.Win.C1Spell.DialogProperty dlgProp;

		private BadWordEventHandler BadWordEvent;
		private System.EventHandler HelpBtnClickEvent;
		private System.EventHandler OptionBtnClickEvent;
		private CompleteEventHandler CompleteEvent;
		private System.EventHandler ChangedEvent;
		private SuggestionEventHandler SuggestionEvent;
		private ThesErrorEventHandler ThesErrorEvent;

		/// <summary>
		/// Constructor for the C1Thesaurus class.
		/// </summary>
		public C1Thesaurus()
		{
			// Validation runs before any other setup, so an instance that fails it throws before
			// its fields are initialized; the returned license object is released in Dispose.
			license = LicenseManager.Validate(typeof(C1.Win.C1Thesaurus.C1Thesaurus), this);
			this.InitializeComponent();
			this.IntializeprivateVars();
		}

		/// <summary>
		/// Puts every field into its starting state. blnIsMainThesFileLoaded must start false so
		/// the first lookup loads the thesaurus file.
		/// </summary>
		private void IntializeprivateVars()
		{
			//initialize private variables
			thesaurusEngine = null;
			this.strMainThesFile = "";
			strMainThesFileWithPath = "";
			// Default dialog font: the generic sans serif family at 8.25 points.
			uiFont = new Font(FontFamily.GenericSansSerif,8.25f);
			optionCaption = C1.Util.Localization.Localizer.GetString("Options...");
			blnOptionBtnVisible = false;
			blnHelpBtnVisible = false;
			autoDlgLanguage = AutomaticDialogEnum.EnglishDialog;
			blnIsMainThesFileLoaded = false;
			synonymList = null;
			synonymCount = 0;
			autoDialog = null;
			checkedWord = "";
			replacementWord = "";
			// These apply until a file has been loaded; LoadMainThesFile then replaces both with
			// the values read from the file header.
			thesLanguage = LanguageEnum.LangEnglish;
			thesVersion = 1;
			cancelled = false;
			dlgProp = new C1.Win.C1Spell.DialogProperty();
			lastError = ErrorTypeEnum.NoErrors;
		}

		#region dispose

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Members are released only on an explicit Dispose; the finalizer path releases just
			// the license and the base component.
			if ( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
				if (thesaurusEngine != null)
				{
					// Closes the file the engine holds; the reference is dropped afterwards so it
					// is not closed twice.
					thesaurusEngine.Close();
					thesaurusEngine = null;
				}
			}
			this.license?.Dispose();
			base.Dispose( disposing );
		}
		#endregion

		#region simple propertys



		/// <summary>
		/// Sets or returns the fully qualified filename of the main thesaurus file.
		/// </summary>
		[C1.Util.Localization.Description("Sets or returns the fully qualified filename of the main thesaurus file."),
		C1.Util.Localization.Category("Misc"), Browsable(true)]
		public string MainThesFile
		{
			get {return strMainThesFile;}
			// Stored trimmed; a null value throws NullReferenceException. An empty value makes
			// LoadMainThesFile fall back to the default file in the system directory.
			set {strMainThesFile = value.Trim();}
		}
		/// <summary>
		/// Returns the synonym collection found for the word.
		/// </summary>
		[C1.Util.Localization.Description("Returns the synonym collection found for the word."), Browsable(false)]
		public StringCollection Synonyms
		{
			// Null before any lookup and after a lookup of a word that is not in the file, rather
			// than an empty collection.
			get {return synonymList;}
		}

		/// <summary>
		/// Returns the synonym chosen as a replacement for the CheckWord method following a thesaurus check.
		/// </summary>
		[C1.Util.Localization.Description("Returns the synonym chosen as a replacement for the CheckWord method following a thesaurus check."), Browsable(false)]
		public string ChangedWord
		{
			// Reset to an empty string at the start of every ThesCheck, so it only reflects the
			// most recent lookup.
			get {return replacementWord;}
		}

		/// <summary>
		/// Returns the language of the words in the current main thesaurus file.
		/// </summary>
		[C1.Util.Localization.Description("Returns the language of the words in the current main thesaurus file."), Browsable(false)]
		public LanguageEnum ThesaurusLanguage
		{
			get {return thesLanguage;}
		}

		/// <summary>
		/// Returns the version the current main thesaurus file.
		/// </summary>
		[C1.Util.Localization.Description("Returns the version the current main thesaurus file."), Browsable(false)]
		public int ThesaurusVersion
		{
			get {return thesVersion;}
		}

		/// <summary>
		/// Returns the code of the last error that occurred on the control.
		/// </summary>
		[C1.Util.Localization.Description("Returns the code of the last error that occurred on the control."), Browsable(false)]
		public ErrorTypeEnum LastThesError
		{
			get {return lastError;}
		}

		/// <summary>
		/// Sets or returns whether the synonym dialog box will be used and the language that should be used to display it.
		/// </summary>
		[C1.Util.Localization.Description("Sets or returns whether the synonym dialog box will be used and the language that should be used to display it."),
		C1.Util.Localization.Category("Dialog"), Browsable(true)]
		public AutomaticDialogEnum AutomaticDialog
		{
			get {return autoDlgLanguage;}
			set {autoDlgLanguage = value;}
		}

		/// <summary>
		/// Sets or returns the title, font and location of the synonym dialog box.
		/// </summary>
		[C1.Util.Localization.Description("Sets or returns the title, font and location of the synonym dialog box."),
			 C1.Util.Localization.Category("Dialog"), Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public C1.Win.C1Spell.DialogProperty DialogProp
		{
			get {return dlgProp;}
		}


		/// <summary>
		/// Sets or returns the caption of the Option button on the synonym dialog box.
		/// </summary>
		[C1.Util.Localization.Description("Sets or returns the caption of the Option button on the synonym dialog box."),
		C1.Util.Localization.Category("Dialog"), Browsable(true)]
		public string OptionBtnCaption
		{
			get {return optionCaption;}
			// Stored trimmed; a null value throws NullReferenceException.
			set {optionCaption = value.Trim();}
		}

		/// <summary>
		/// Sets or returns if the Option button is visible on the synonym dialog box.
		/// </summary>
		[C1.Util.Localization.Description("Sets or returns if the Option button is visible on the synonym dialog box."),
		C1.Util.Localization.Category("Dialog"), Browsable(true)]
		public bool OptionBtnVisible
		{
			get {return blnOptionBtnVisible;}
			set {blnOptionBtnVisible = value;}
		}

		/// <summary>
		/// Sets or returns if the Help button is visible on the synonym dialog box.
		/// </summary>
		[C1.Util.Localization.Description("Sets or returns if the Help button is visible on the synonym dialog box."),
			C1.Util.Localization.Category("Dialog"), Browsable(true)]
		public bool HelpBtnVisible
		{
			get {return blnHelpBtnVisible;}
			set {blnHelpBtnVisible = value;}
		}
		#endregion



		/// <summary>
		/// Sets a word to be looked up in the thesaurus.
		/// </summary>
		/// <param name="word">The word to be looked up.</param>
		/// <returns>The replacement chosen for the word, or the word that was looked up if no replacement was chosen.</returns>
		[C1.Util.Localization.Description("Sets a word to be looked up in the thesaurus."), Browsable(false)]
		public string CheckWord(string word)
		{
			// Only the first word of the trimmed input, as TextUtil.FirstWord returns it, is
			// looked up. A null word throws here before any lookup or event.
			checkedWord = word.Trim();
			checkedWord = TextUtil.FirstWord(checkedWord);
			ThesCheck(checkedWord);

			// An empty or whitespace-only replacement counts as no replacement, so the looked-up
			// word is returned instead.
			if (replacementWord.Trim() == "") return checkedWord;
			else return replacementWord;
		}

		/// <summary>
		/// Fired when the word being checked is not found in the main thesaurus file.
		/// </summary>
		[C1.Util.Localization.Description("Fired when the word being checked is not found in the main thesaurus file.")]
		public event BadWordEventHandler NotFound
		{
			// Each event keeps its own private delegate field; handlers run in subscription order,
			// and removing one that was never added leaves the list unchanged.
			add {BadWordEvent = (BadWordEventHandler) System.Delegate.Combine(BadWordEvent, value);}
			remove {BadWordEvent = (BadWordEventHandler) System.Delegate.Remove(BadWordEvent, value);}
		}

		/// <summary>
		/// Called to raise the <see cref="C1Thesaurus.NotFound"/> event.
		/// </summary>
		/// <param name="e">A <see cref="NotFoundEventArgs"/> object that contains event data</param>
		protected internal virtual void OnBadWord(NotFoundEventArgs e)
		{
			if (BadWordEvent != null) BadWordEvent(this, e);
		}

		/// <summary>
		/// Fired when the Help button on the synonym dialog box is clicked.
		/// </summary>
		[C1.Util.Localization.Description("Fired when the Help button on the synonym dialog box is clicked.")]
		public event System.EventHandler HelpBtnClick
		{
			add {HelpBtnClickEvent = (System.EventHandler) System.Delegate.Combine(HelpBtnClickEvent, value);}
			remove {HelpBtnClickEvent = (System.EventHandler) System.Delegate.Remove(HelpBtnClickEvent, value);}
		}

		/// <summary>
		/// Called to raise the <see cref="C1Thesaurus.HelpBtnClick"/> event.
		/// </summary>
		/// <param name="e">A <see cref="System.EventArgs"/> object that contains event data</param>
		protected internal virtual void OnHelpBtnClick(System.EventArgs e)
		{
			if (HelpBtnClickEvent != null) HelpBtnClickEvent(this, e);
		}

		/// <summary>
		/// Fired when the Options button on the synonym dialog box is clicked.
		/// </summary>
		[C1.Util.Localization.Description("Fired when the Options button on the synonym dialog box is clicked.")]
		public event System.EventHandler OptionBtnClick
		{
			add {OptionBtnClickEvent = (System.EventHandler) System.Delegate.Combine(OptionBtnClickEvent, value);}
			remove {OptionBtnClickEvent = (System.EventHandler) System.Delegate.Remove(OptionBtnClickEvent, value);}
		}

		/// <summary>
		/// Called to raise the <see cref="C1Thesaurus.OptionBtnClick"/> event.
		/// </summary>
		/// <param name="e">A <see cref="System.EventArgs"/> object that contains event data</param>
		protected internal virtual void OnOptionBtnClick(System.EventArgs e)
		{
			if (OptionBtnClickEvent != null) OptionBtnClickEvent(this, e);
		}

		/// <summary>
		/// Fired after the thesaurus check is performed.
		/// </summary>
		[C1.Util.Localization.Description("Fired after the thesaurus check is performed.")]
		public event CompleteEventHandler Complete
		{
			add {CompleteEvent = (CompleteEventHandler) System.Delegate.Combine(CompleteEvent, value);}
			remove {CompleteEvent = (CompleteEventHandler) System.Delegate.Remove(CompleteEvent, value);}
		}

		/// <summary>
		/// Called to raise the <see cref="C1Thesaurus.Complete"/> event.
		/// </summary>
		/// <param name="e">A <see cref="CompleteEventArgs"/> object that contains event data</param>
		protected internal virtual void OnComplete(CompleteEventArgs e)
		{
			if (CompleteEvent != null) CompleteEvent(this, e);
		}

		/// <summary>
		/// Fired to indicate that the user pressed the Replace button on the synonym dialog box.
		/// </summary>
		[C1.Util.Localization.Description("Fired to indicate that the user pressed the Replace button on the synonym dialog box.")]
		public event System.EventHandler Changed
		{
			add {ChangedEvent = (System.EventHandler) System.Delegate.Combine(ChangedEvent, value);}
			remove {ChangedEvent = (System.EventHandler) System.Delegate.Remove(ChangedEvent, value);}
		}

		/// <summary>
		/// Called to raise the <see cref="C1Thesaurus.Changed"/> event.
		/// </summary>
		/// <param name="e">A <see cref="System.EventArgs"/> object that contains event data</param>
		protected internal virtual void OnChanged(System.EventArgs e)
		{
			if (ChangedEvent != null) ChangedEvent(this, e);
		}

		/// <summary>
		/// Fired after each synonym is added to the Synonym collection.
		/// </summary>
		[C1.Util.Localization.Description("Fired after each synonym is added to the Synonym collection.")]
		public event SuggestionEventHandler Suggestion
		{
			add {SuggestionEvent = (SuggestionEventHandler) System.Delegate.Combine(SuggestionEvent, value);}
			remove {SuggestionEvent = (SuggestionEventHandler) System.Delegate.Remove(SuggestionEvent, value);}
		}

		/// <summary>
		/// Called to raise the <see cref="C1Thesaurus.Suggestion"/> event.
		/// </summary>
		/// <param name="e">A <see cref="SuggestionEventArgs"/> object that contains event data</param>
		protected internal virtual void OnSuggestion(SuggestionEventArgs e)
		{
			if (SuggestionEvent != null) SuggestionEvent(this,e);
		}

		/// <summary>
		/// Fired when an error was occured
		/// </summary>
		[C1.Util.Localization.Description("Fired when an error was occured")]
		public event ThesErrorEventHandler ThesError
		{
			add {ThesErrorEvent = (ThesErrorEventHandler) System.Delegate.Combine(ThesErrorEvent, value) ;}
			remove {ThesErrorEvent = (ThesErrorEventHandler) System.Delegate.Remove(ThesErrorEvent, value);}
		}

		/// <summary>
		/// Called to raise the <see cref="C1Thesaurus.ThesError"/> event.
		/// </summary>
		/// <param name="e">A <see cref="ThesErrorEventArgs"/> object that contains event data</param>
		protected internal virtual void OnThesError(ThesErrorEventArgs e)
		{
			if (ThesErrorEvent != null) ThesErrorEvent(this, e);
		}

		#region internal
		/// <summary>
		/// Handles ErrorRaised from the engine. Records the error in lastError, replaces the
		/// description with a localized text, and forwards the same args object to ThesError
		/// subscribers. Error types not listed keep their description and leave lastError
		/// unchanged.
		/// </summary>
		private void ErrorHandler(object sender, ThesErrorEventArgs e)
		{
			switch(e.ErrorType)
			{
				case ErrorTypeEnum.CanNotFindFile:
					lastError = ErrorTypeEnum.CanNotFindFile;  
					e.ErrorDesc = C1.Util.Localization.Localizer.GetString("Thesaurus file not found.");
					break;
				case ErrorTypeEnum.CanNotOpenFile:
					lastError = ErrorTypeEnum.CanNotOpenFile;
					e.ErrorDesc = C1.Util.Localization.Localizer.GetString("Cannot open thesaurus file.");
					break;	
				case ErrorTypeEnum.WrongFileVersion:
					lastError = ErrorTypeEnum.WrongFileVersion;
					e.ErrorDesc = C1.Util.Localization.Localizer.GetString("Wrong thesaurus version.");
					break;
				case ErrorTypeEnum.InvalidFile:
					lastError = ErrorTypeEnum.InvalidFile;
					e.ErrorDesc = C1.Util.Localization.Localizer.GetString("Invalid thesaurus file.");
					break;
			}
			this.OnThesError(e);
			return;
		}

		/// <summary>
		/// Loads the current main thesaurus file
		/// </summary>
		/// <returns>true if the file was loaded; otherwise, false.</returns>
		private bool LoadMainThesFile()
		{
			// An empty MainThesFile falls back to c1th_ae.the in the Windows system directory.
			if (strMainThesFile != "") strMainThesFileWithPath = strMainThesFile;	
			else strMainThesFileWithPath = System.Environment.SystemDirectory+"\\c1th_ae.the";

			// A new engine is created on each load attempt. The handler is attached before Load so
			// that errors raised while loading reach ErrorHandler.
			thesaurusEngine = new ThesaurusEngine(strMainThesFileWithPath);
			thesaurusEngine.ErrorRaised += new ThesErrorEventHandler(this.ErrorHandler);

			CheckMode loadStatus = thesaurusEngine.Load();
			// Load also reports a bad version or an unreadable index as CanNotOpenFile, so those
			// cases leave the file unloaded too and are retried on the next lookup.
			if (loadStatus == CheckMode.CanNotFindFile || loadStatus == CheckMode.CanNotOpenFile) 
			{
				blnIsMainThesFileLoaded = false;
				return false;
			}

			// Language and version are copied only after a successful load.
			thesLanguage = thesaurusEngine.Language;
			thesVersion = thesaurusEngine.Version;
			blnIsMainThesFileLoaded = true;

			return true;
		}

		/// <summary>
		/// Clears the previous lookup's results so a failed load leaves no stale synonyms or
		/// replacement behind.
		/// </summary>
		private void ReInitializeTheVars()
		{
			synonymList = null;
			synonymCount = 0;
			replacementWord = "";
			cancelled = false;
		}

		private LookupResult ThesCheckProcess(string strChosenWord)
		{
			ReInitializeTheVars();

			// The file is loaded on the first lookup, and again on every later lookup while the
			// previous load has failed.
			if (!blnIsMainThesFileLoaded) 
			{
				if (!this.LoadMainThesFile()) return LookupResult.LoadFailed;
			}
			// Find stores the matched position inside the engine, and GetSynonyms consumes it.
			// Find must therefore run right before GetSynonyms for the same word.
			if (thesaurusEngine.Find(strChosenWord) < 0) return LookupResult.NotFound;
			else return LookupResult.Found;
		}

		internal void ThesCheck(string strChosenWord)
		{
			replacementWord = "";
			LookupResult checkResult = this.ThesCheckProcess(strChosenWord);
			// After a load failure no NotFound, dialog or Complete event follows. The failure is
			// visible only through ThesError and LastThesError.
			if (checkResult == LookupResult.LoadFailed) return;
			if (checkResult == LookupResult.NotFound) 
			{
				synonymList = null;
				synonymCount = 0;
				NotFoundEventArgs e = new NotFoundEventArgs(ProblemEnum.NotInThes);
				this.OnBadWord(e);
			}
			else 
			{
				// Uses the position Find has just stored in the engine.
				synonymList = thesaurusEngine.GetSynonyms(strChosenWord);
				synonymCount = synonymList.Count;
			} 
	
			// With NoDialog the lookup ends here, and Complete is not raised.
			if (autoDlgLanguage == AutomaticDialogEnum.NoDialog) return;
 
			autoDialog = new ThesaurusForm();
			autoDialog.Thesaurus = this;
			// ShowDialog is modal, so Complete is raised only after the dialog closes.
			autoDialog.ShowDialog();
			CompleteEventArgs ce = new CompleteEventArgs(cancelled);
			this.OnComplete(ce);
		}
		#endregion
		#region component designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
		}
		#endregion
		#region private enumeration
		/// <summary>
		/// Outcomes of ThesCheckProcess. LoadFailed ends ThesCheck without raising any further
		/// event.
		/// </summary>
		private enum LookupResult
		{
			Found,
			LoadFailed,			 
			NotFound
		}
		#endregion
	
	} 
	#region event arguments
	/// <summary>
	/// Provides data for the Thesaurus.NotFound event.
	/// </summary>
	public class NotFoundEventArgs : System.EventArgs
	{
		private ProblemEnum BadWordType;
		/// <summary>
		/// Overloaded constructor. It creates a new NotFoundEventArgs object representing the word that has been flagged as not found.
		/// </summary>
		public NotFoundEventArgs()
		{
			BadWordType = ProblemEnum.NotInThes;
		}

		/// <summary>
		/// Overloaded constructor. It creates a new NotFoundEventArgs object representing the word that has been flagged as not
		///  found and the type of problem.
		/// </summary>
		/// <param name="problem">A <see cref="ProblemEnum"/> object representing the type of problem</param>
		public NotFoundEventArgs(ProblemEnum problem)
		{
			BadWordType = problem;
		}

		/// <summary>
		/// Returns or sets the type of problem encountered for this word.
		/// </summary>
		public ProblemEnum Problem 
		{
			get {return BadWordType;}
			set {BadWordType = value;}
		}
	}

	/// <summary>
	/// Provides data for the Thesaurus.Complete event.
	/// </summary>
	public class  CompleteEventArgs: System.EventArgs
	{
		private bool blnCancelled;
		/// <summary>
		/// Overloaded constructor. It creates a new CompleteEventArgs object.
		/// </summary>
		public CompleteEventArgs()
		{
			blnCancelled = false;
		}
		/// <summary>
		/// Overloaded constructor. It creates a new CompleteEventArgs object.
		/// </summary>
		/// <param name="status">The value returned by the Cancelled property.</param>
		public CompleteEventArgs(bool status)
		{
			blnCancelled = status;
		}
		/// <summary>
		/// Returns whether the user has chosen to cancel the thesaurus check's use of the supplied dialog box.
		/// </summary>
		public bool Cancelled
		{
			get {return blnCancelled;}
			set {blnCancelled = value;}
		}
	}

	/// <summary>
	/// Provides data for the Thesaurus.Suggestion event.
	/// </summary>
	public class SuggestionEventArgs: System.EventArgs
	{
		private int iPos;
		private bool blnCancelSug;

		/// <summary>
		/// Overloaded constructor. It creates a new SuggestionEventArgs object.
		/// </summary>
		public SuggestionEventArgs()
		{
			blnCancelSug = false;
			// -1 means no position has been assigned yet.
			iPos = -1;
		}
		/// <summary>
		/// Overloaded constructor. It creates a new SuggestionEventArgs object.
		/// </summary>
		/// <param name="index">An <see cref="Int32"/> representing the index of the suggestion for this word </param>
		/// <param name="cancel">An <see cref="System.Boolean"/> set to either true or false. Set to true to cancel the operation; otherwise, false.</param>
		public SuggestionEventArgs(int index, bool cancel)
		{
			iPos = index;
			blnCancelSug = cancel;
		}

		/// <summary>
		/// Returns or sets the position of this suggestion in the Suggestions array. This position starts at 0.
		/// </summary>
		public int Index
		{
			get {return iPos;}
			set {iPos = value;}
		}

		/// <summary>
		/// Returns or sets whether to cancel the current synonym operation.
		/// </summary>
		public bool Cancel
		{
			get {return blnCancelSug;}
			set {blnCancelSug = value;}
		}
	}

	/// <summary>
	/// Provides data for the Thesaurus.ThesError event.
	/// </summary>
	public class ThesErrorEventArgs: System.EventArgs
	{
		private ErrorTypeEnum error;
		private string strErrorDesc;

		/// <summary>
		/// Overloaded constructor. It creates a new ThesErrorEventArgs object.
		/// </summary>
		public ThesErrorEventArgs()
		{
			// ErrorHandler later replaces the empty description for the error types it knows.
			strErrorDesc = "";
			error = ErrorTypeEnum.NoErrors;
		}

		/// <summary>
		/// Overloaded constructor. It creates a new ThesErrorEventArgs object.
		/// </summary>
		/// <param name= "errorType">An <see cref="ErrorTypeEnum"/> representing the error code</param>
		/// <param name= "errorDesc">A <see cref="System.String"/> representing the error description</param>
		public ThesErrorEventArgs(ErrorTypeEnum errorType, string errorDesc)
		{
			error = errorType;
			strErrorDesc = errorDesc;
		}

		/// <summary>
		/// Returns or sets the error code.
		/// </summary>
		public ErrorTypeEnum ErrorType
		{
			get {return error;}
			set {error = value;}
		}

		/// <summary>
		/// Returns or sets the error description.
		/// </summary>
		public string ErrorDesc
		{
			get {return strErrorDesc;}
			set {strErrorDesc = value;}
		}
	}
	#endregion
}
