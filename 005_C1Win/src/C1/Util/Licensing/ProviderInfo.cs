// Stand-in for the product's licence provider: it grants no licence to anything (there is no key
// and nothing passes it), so LicenseManager.Validate refuses every licensed component. Shared
// source, also compiled into 004.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Util.Licensing
{
	internal class ProviderInfo : LicenseProvider
	{
		public ProviderInfo()
		{
		}

		/// <summary>
		/// Grants no licence: throws LicenseException when the caller allows exceptions, else
		/// returns null.
		/// </summary>
		public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
		{
			if (allowExceptions)
				throw new LicenseException(type, instance, "No licence is granted for " + type.FullName + ".");
			return null;
		}

		/// <summary>
		/// Shows a plain about box naming the component's assembly and version.
		/// </summary>
		internal static void ShowAboutBox(object component)
		{
			Type type = component != null ? component.GetType() : typeof(ProviderInfo);
			System.Reflection.AssemblyName name = type.Assembly.GetName();
			MessageBox.Show(name.Name + " " + name.Version + "\nNo licence is granted.", "About " + type.Name);
		}
	}
}
