/*
 * Dialog that shows the word looked up by a C1Thesaurus together with its synonyms, and lets the
 * user choose or type a replacement. Thesaurus must be set before the form loads. Load applies the
 * title, position and font; the first Activated then fills the labels and the synonym list.
 * Replace or Cancel report the choice back through the thesaurus's replacementWord, cancelled and
 * OnChanged before closing, while Help and Options only raise the thesaurus's events.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Thesaurus
{
	internal class ThesaurusForm : System.Windows.Forms.Form
	{
		#region ** fields

		/// <summary>
		/// Texts for the SpanishDialog case of AutomaticDialog; the two groups below serve
		/// GermanDialog and FrenchDialog. EnglishDialog keeps the texts set in InitializeComponent.
		/// </summary>
		const string	const_SpSearchBy		= "&Buscar por:"	;
		const string	const_SpChangeTo		= "Cambiar por:"	;
		const string	const_SpSynonyms		= "Sinónimos:"	;
		const string	const_SpNoSyn			= "(Sin Sugerencias)";
		const string	const_SpReplace			= "&Remplazar"	;
		const string	const_SpButtCancel		= "Cancelar"		;
		const string	const_SpOption			= "&Opciones..."	;
		const string	const_SpHelp			= "&Ayuda"		;

		const string	const_GeSearchBy		= "&Nachschlagen:"	;
		const string	const_GeChangeTo		= "Ändern:"		;
		const string	const_GeSynonyms		= "Synonym:"	;
		const string	const_GeNoSyn			= "(Keine Synonyme)";
		const string	const_GeReplace			= "&Ersetzen"	;
		const string	const_GeButtCancel		= "Abbrechen"	;
		const string	const_GeOption			= "&Optionen..."	;
		const string	const_GeHelp			= "&Helfen"		;

		const string	const_FrSearchBy		= "&Chercher:"	;
		const string	const_FrChangeTo		= "Remplacer par:"	;
		const string	const_FrSynonyms		= "Synonymes:";
		const string	const_FrNoSyn			= "(Pas de synonyme)";
		const string	const_FrReplace			= "&Remplace"	;
		const string	const_FrButtCancel		= "Annuler"	;
		const string	const_FrOption			= "&Options..."	;
		const string	const_FrHelp			= "&Aide"		;
		
		private	System.Windows.Forms.Label		m_labSearchBy;			//	your word			
		private	System.Windows.Forms.Label		m_labChangeTo;			//	New word
		private	System.Windows.Forms.Label		m_labSynonyms;			//	synnonyms
				
		private	System.Windows.Forms.ComboBox	m_combSyn;				//	list of syn
		private	System.Windows.Forms.TextBox	m_textWord;
		
		private	System.Windows.Forms.Button		m_buttCancel;
		private	System.Windows.Forms.Button		m_buttHelp;
		private	System.Windows.Forms.Button		m_buttOptions;
		private	System.Windows.Forms.Button		m_buttReplace;

		private C1Thesaurus		m_thesaurus;
		
		/// <summary>
		/// Fetched through the localizer and used only as the no-synonyms entry for EnglishDialog.
		/// </summary>
		private string		m_strNoSyn = C1.Util.Localization.C1Localizer.GetString("(No Synonyms)");	
		/// <summary>
		/// Set once InitCombo has run. Activated fires each time the form regains focus, so without
		/// this flag the list would gain a duplicate set of entries on every activation.
		/// </summary>
		private bool		m_bShowOpen;
		private System.ComponentModel.Container components = null;
		#endregion

		#region ** constructor
		public ThesaurusForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			InitializeFields();
		}
		private void InitializeFields()	
		{
			m_thesaurus = null;
			m_bShowOpen = false;
		}
		#endregion

		#region ** object model
		/// <summary>
		/// InitDialog reads this during Load, so it must be set before the form is shown.
		/// </summary>
		public		C1Thesaurus		Thesaurus
		{
			get
			{
				return m_thesaurus;
			} 
			set{m_thesaurus = value;}
		}
		#endregion

		#region ** overrides
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Clears the list and drops the thesaurus reference before the base disposal.
			m_bShowOpen = false;
			m_combSyn.Items.Clear();
			m_thesaurus	= null;
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region ** private behavor
		private void InitializeComponent() 
		{
			this.m_labSynonyms = new System.Windows.Forms.Label();
			this.m_textWord = new System.Windows.Forms.TextBox();
			this.m_buttOptions = new System.Windows.Forms.Button();
			this.m_buttCancel = new System.Windows.Forms.Button();
			this.m_buttReplace = new System.Windows.Forms.Button();
			this.m_combSyn = new System.Windows.Forms.ComboBox();
			this.m_buttHelp = new System.Windows.Forms.Button();
			this.m_labSearchBy = new System.Windows.Forms.Label();
			this.m_labChangeTo = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// m_labSynonyms
			// 
			this.m_labSynonyms.Location = new System.Drawing.Point(8, 80);
			this.m_labSynonyms.Name = "label3";
			this.m_labSynonyms.Size = new System.Drawing.Size(80, 16);
			this.m_labSynonyms.TabIndex = 2;
			this.m_labSynonyms.Text = "Synonyms:";
			// 
			// m_textWord
			// 
			this.m_textWord.Location = new System.Drawing.Point(88, 16);
			this.m_textWord.Name = "m_textWord";
			this.m_textWord.ReadOnly = true;
			this.m_textWord.Size = new System.Drawing.Size(200, 20);
			this.m_textWord.TabIndex = 3;
			this.m_textWord.Text = "textBox1";
			// 
			// m_buttOptions
			// 
			this.m_buttOptions.Location = new System.Drawing.Point(304, 144);
			this.m_buttOptions.Name = "m_buttOptions";
			this.m_buttOptions.Size = new System.Drawing.Size(108, 24);
			this.m_buttOptions.TabIndex = 8;
			this.m_buttOptions.Text = "&Options...";
			this.m_buttOptions.Click += new System.EventHandler(this.m_buttOptions_Click);
			// 
			// m_buttCancel
			// 
			this.m_buttCancel.Location = new System.Drawing.Point(304, 40);
			this.m_buttCancel.Name = "m_buttCancel";
			this.m_buttCancel.Size = new System.Drawing.Size(108, 24);
			this.m_buttCancel.TabIndex = 6;
			this.m_buttCancel.Text = "&Cancel";
			this.m_buttCancel.Click += new System.EventHandler(this.m_buttCancel_Click);
			// 
			// m_buttReplace
			// 
			this.m_buttReplace.Location = new System.Drawing.Point(304, 8);
			this.m_buttReplace.Name = "m_buttReplace";
			this.m_buttReplace.Size = new System.Drawing.Size(108, 24);
			this.m_buttReplace.TabIndex = 5;
			this.m_buttReplace.Text = "&Replace";
			this.m_buttReplace.Click += new System.EventHandler(this.m_buttReplace_Click);
			// 
			// m_combSyn
			// 
			this.m_combSyn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple;
			this.m_combSyn.DropDownWidth = 200;
			this.m_combSyn.Location = new System.Drawing.Point(88, 56);
			this.m_combSyn.Name = "m_combSyn";
			this.m_combSyn.Size = new System.Drawing.Size(200, 120);
			this.m_combSyn.TabIndex = 9;
			this.m_combSyn.Text = "comboBox1";
			// 
			// m_buttHelp
			// 
			this.m_buttHelp.Location = new System.Drawing.Point(304, 72);
			this.m_buttHelp.Name = "m_buttHelp";
			this.m_buttHelp.Size = new System.Drawing.Size(108, 24);
			this.m_buttHelp.TabIndex = 7;
			this.m_buttHelp.Text = "&Help";
			this.m_buttHelp.Click += new System.EventHandler(this.m_buttHelp_Click);
			// 
			// m_labSearchBy
			// 
			this.m_labSearchBy.Location = new System.Drawing.Point(8, 16);
			this.m_labSearchBy.Name = "label1";
			this.m_labSearchBy.Size = new System.Drawing.Size(80, 16);
			this.m_labSearchBy.TabIndex = 0;
			this.m_labSearchBy.Text = "Looked Up:";
			// 
			// m_labChangeTo
			// 
			this.m_labChangeTo.Location = new System.Drawing.Point(8, 56);
			this.m_labChangeTo.Name = "label2";
			this.m_labChangeTo.Size = new System.Drawing.Size(88, 16);
			this.m_labChangeTo.TabIndex = 1;
			this.m_labChangeTo.Text = "Change &To:";
			// 
			// AutoDlg
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(426, 186);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.m_combSyn,
																		  this.m_buttOptions,
																		  this.m_buttHelp,
																		  this.m_buttCancel,
																		  this.m_buttReplace,
																		  this.m_textWord,
																		  this.m_labSynonyms,
																		  this.m_labChangeTo,
																		  this.m_labSearchBy});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "AutoDlg";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Thesaurus";
			this.Load += new System.EventHandler(this.AutoDlg_Load);
			this.Activated += new System.EventHandler(this.AutoDlg_Activated);
			this.ResumeLayout(false);

		}
		private void AutoDlg_Load(object sender, System.EventArgs e)
		{
			InitDialog();
		}
		/// <summary>
		/// An empty title falls back to the localized "Thesaurus", and a coordinate of 0 counts as
		/// unset: a Location of (0, 150) sets Top to 150 and leaves Left unchanged.
		/// </summary>
		private void InitDialog()
		{
			if(m_thesaurus.DialogProp.Title != "")
				Text = m_thesaurus.DialogProp.Title;
			else
			{
				Text = C1.Util.Localization.C1Localizer.GetString("Thesaurus");
			}

			if(m_thesaurus.DialogProp.Location.Y != 0)
				Top = m_thesaurus.DialogProp.Location.Y;

			if(m_thesaurus.DialogProp.Location.X != 0)
				Left = m_thesaurus.DialogProp.Location.X;
			
			Font = m_thesaurus.DialogProp.Font;
		}

		/// <summary>
		/// With no synonym list, the text shows the checked word and the list gets one no-synonyms
		/// entry in the dialog's language, or no entry for an AutomaticDialog value outside the
		/// four cases.
		/// </summary>
		private void InitCombo()
		{		
			SetBtnText();

			// hide the option button 
			if(m_thesaurus.OptionBtnVisible)
				m_buttOptions.Visible = true;
			else
				m_buttOptions.Visible = false;

			// hide the help button 
			if(m_thesaurus.HelpBtnVisible)
				m_buttHelp.Visible = true;
			else
				m_buttHelp.Visible = false;

			m_textWord.Text			= m_thesaurus.checkedWord;
			if( m_thesaurus.synonymList == null )
			{
				m_combSyn.Text	= m_thesaurus.checkedWord;

				switch( m_thesaurus.AutomaticDialog )
				{
					case AutomaticDialogEnum.EnglishDialog:
						m_combSyn.Items.Add( m_strNoSyn );
						break;
					case AutomaticDialogEnum.SpanishDialog:
						m_combSyn.Items.Add( const_SpNoSyn);	
						break;

					case AutomaticDialogEnum.GermanDialog:
						m_combSyn.Items.Add( const_GeNoSyn );	
						break;

					case AutomaticDialogEnum.FrenchDialog:
						m_combSyn.Items.Add( const_FrNoSyn );	
						break;
				}
			}
			else
			{
				for(int i = 0; i < m_thesaurus.Synonyms.Count; ++i)
				{				
					m_combSyn.Items.Add( m_thesaurus.Synonyms[i] );	
									
					// Raised after each synonym is added; a handler that sets Cancel stops the
					// loop with that synonym already in the list, so 5 synonyms cancelled at index
					// 2 leave 3 entries.
					SuggestionEventArgs e = new SuggestionEventArgs( i, false );
					m_thesaurus.OnSuggestion( e);
					if( e.Cancel == true )
						break;
				}

				// Selects the first synonym when the list has any.
				if( m_combSyn.Items.Count > 0 )
					m_combSyn.SelectedIndex	= 0;
			}

			// Focus and SelectAll let the user type over the selected text at once; the Simple
			// style makes the combo an editable box with its list always shown.
			m_combSyn.Focus();
			m_combSyn.SelectAll();
		}
		private void		SetBtnText()
		{
			switch(m_thesaurus.AutomaticDialog)
			{
				case AutomaticDialogEnum.SpanishDialog:
					m_labSearchBy.Text		= const_SpSearchBy;
					m_labChangeTo.Text		= const_SpChangeTo;
					m_labSynonyms.Text		= const_SpSynonyms;
					m_buttReplace.Text		= const_SpReplace;		
					m_buttCancel.Text		= const_SpButtCancel;
					m_buttHelp.Text			= const_SpHelp;
					m_buttOptions.Text		= const_SpOption;
					break;

				case AutomaticDialogEnum.GermanDialog:
					m_labSearchBy.Text		= const_GeSearchBy	;
					m_labChangeTo.Text		= const_GeChangeTo;
					m_labSynonyms.Text		= const_GeSynonyms;
					m_buttReplace.Text		= const_GeReplace;
					m_buttCancel.Text		= const_GeButtCancel;
					m_buttHelp.Text			= const_GeHelp;
					m_buttOptions.Text		= const_GeOption;
					break;

				case AutomaticDialogEnum.FrenchDialog:
					m_labSearchBy.Text		= const_FrSearchBy;
					m_labChangeTo.Text		= const_FrChangeTo;
					m_labSynonyms.Text		= const_FrSynonyms;
					m_buttReplace.Text		= const_FrReplace;
					m_buttCancel.Text		= const_FrButtCancel;
					m_buttHelp.Text			= const_FrHelp;
					m_buttOptions.Text		= const_FrOption;
					break;
			}
			// After trimming, a nonblank optionCaption overrides the Options text for every
			// language: "  More  " becomes "More".
			string strTmp = m_thesaurus.optionCaption.Trim();
			if( strTmp != "" )
				m_buttOptions.Text = strTmp;
		}
		#endregion

		#region ** event handlers
		private void m_buttReplace_Click(object sender, System.EventArgs e)
		{
			// Takes the combo's edited text, so the replacement may be typed rather than picked.
			// OnChanged runs before Close, while the form is still open.
			m_thesaurus.replacementWord = m_combSyn.Text.Trim();
			m_thesaurus.cancelled = false;
			m_thesaurus.OnChanged( System.EventArgs.Empty);

			Close();
		}

		private void m_buttCancel_Click(object sender, System.EventArgs e)
		{
			// replacementWord is left as it was. Closing the form any other way sets neither
			// field.
			m_thesaurus.cancelled = true;
			Close();
		}

		/// <summary>
		/// Help and Options raise the thesaurus events and leave the dialog open.
		/// </summary>
		private void m_buttHelp_Click(object sender, System.EventArgs e)
		{
			m_thesaurus.OnHelpBtnClick( e);
		}

		private void m_buttOptions_Click(object sender, System.EventArgs e)
		{
			m_thesaurus.OnOptionBtnClick( e);
		}
		private	void AutoDlg_Activated(object sender, System.EventArgs e)
		{
			if( m_bShowOpen == false )
			{
				m_bShowOpen = true;
				InitCombo();
			}
		}
		#endregion
	}
}
