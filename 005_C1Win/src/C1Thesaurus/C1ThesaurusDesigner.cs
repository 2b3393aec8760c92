/*
 * Adds an about-box command to the component's design-time verbs, which shows the about box for
 * the component being designed.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Reflection;

namespace C1.Win.C1Thesaurus
{
	using C1.Win.C1Thesaurus;

	public class C1ThesaurusDesigner : ComponentDesigner
	{
		#region ** fields

		Assembly   _assembly;
		Component  _privateComp;

		#endregion

		private void ShowAboutBoxTestThesaurus(object sender, System.EventArgs e)
		{
			ProviderInfo.ShowAboutBox(_privateComp);
		}

		#region ** Exports
		public override void Initialize(IComponent component)
		{
			base.Initialize(component);
			// Kept so the verb handler can hand this component to ProviderInfo.ShowAboutBox.
			_privateComp	= (Component)base.Component;
			_assembly		= Assembly.GetAssembly(component.GetType());
			Verbs.Add(new DesignerVerb(C1.Util.Localization.C1Localizer.GetString("About VelteNor C1Thesaurus..."), new EventHandler(ShowAboutBoxTestThesaurus)));
		}
		#endregion
	}
}
