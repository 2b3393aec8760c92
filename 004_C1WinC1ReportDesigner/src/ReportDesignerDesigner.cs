using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.ComponentModel;
using System.Windows.Forms.Design;
using C1.Win.C1Report;
using C1.Util.Licensing;

namespace C1.Win.C1ReportDesigner
{
	internal class ReportDesignerDesigner : ControlDesigner
	{
		public override void Initialize(IComponent component)
		{
			// Base initialization must run first so the designer is bound to the component before
			// the Verbs collection is touched.
			base.Initialize(component);

			// add verb to show About box
			// The verb appears in the control's design-time context menu and property grid.
			this.Verbs.Add(new DesignerVerb(C1.Util.Localization.C1Localizer.GetString("About C1ReportDesigner..."), new EventHandler(this.ShowAboutBox)));
		}

		void ShowAboutBox(object sender, EventArgs e)
		{
			ProviderInfo.ShowAboutBox(this.Component);
        }
    }
}
