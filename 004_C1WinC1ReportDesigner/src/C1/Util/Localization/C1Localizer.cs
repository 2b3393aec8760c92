using System;
using System.Collections;
using System.ComponentModel;
namespace C1.Util.Localization {
	// Description attribute which return localized string using C1.Util.Localization.C1Localizer.GetStringDescription().
	[AttributeUsage(AttributeTargets.All)]
	internal class C1DescriptionAttribute : System.ComponentModel.DescriptionAttribute {
		private string _key = null;

		public C1DescriptionAttribute(string key) {
			_key = key;
			DescriptionValue = key;
		}

		public C1DescriptionAttribute(string key, string description) {
			_key = key;
			DescriptionValue = description;
		}
		/// <summary>
		/// Looks up the localized text only on the first read, then clears _key so later reads
		/// reuse DescriptionValue. If the lookup returns null, the text given to the constructor
		/// stays.
		/// </summary>
		public override string Description {
			get {
				if(_key!=null) {
					string tmpdesc = C1Localizer.GetStringDescription(_key);
					if(tmpdesc!=null)
						DescriptionValue = tmpdesc;
					_key = null;
				}
				return base.Description;
			}
		}
	}
	// Category attribute which return localized string using C1.Util.Localization.C1Localizer.GetStringCategory().
	[AttributeUsage(AttributeTargets.All)]
	internal class C1CategoryAttribute : System.ComponentModel.CategoryAttribute {
		private string _value = null;
		public C1CategoryAttribute(string name) : base(name) {
		}
		/// <summary>
		/// Caches the first result in _value. A null lookup falls back to the category name itself,
		/// so a name missing from the tables still shows.
		/// </summary>
		protected override string GetLocalizedString(string value) {
			if(_value!=null)
				return _value;
			_value = C1Localizer.GetStringCategory(value);
			if(_value == null)
				_value = value;
			return _value;
		}
	}

	// Returns the localized strings from the tables that StringTables fills once, on first use.
	internal class C1Localizer {
		private static readonly Hashtable _desc = new Hashtable();
		private static readonly Hashtable _cat = new Hashtable();
		private static readonly Hashtable _getStr = new Hashtable();

		static C1Localizer() {
			StringTables.InitTables(_desc, _cat, _getStr, new Hashtable());
		}
		// The localized text, or the key itself when the tables hold no entry for it.
		public static string GetString(string key) {
			string s = _getStr[key] as string;
			return s != null ? s : key;
		}
		// The localized description, or null when the tables hold no entry for the key.
		public static string GetStringDescription(string key) {
			return _desc[key] as string;
		}
		// The localized category name, or null when the tables hold no entry for it.
		public static string GetStringCategory(string key) {
			return _cat[key] as string;
		}
	}

	internal partial class  StringTables {
		internal static void InitTables(Hashtable htDesc, Hashtable htCat, Hashtable htGetStr, Hashtable htForms) {
			InitTables(htDesc, htCat, htGetStr, htForms, System.Globalization.CultureInfo.CurrentCulture.Name);
		}
		internal static void InitTables(Hashtable htDesc, Hashtable htCat, Hashtable htGetStr, Hashtable htForms, string locale) {
			LoadPartTables(htDesc, htCat, htGetStr, htForms, locale);
		}
		// A part that has its own tables fills them here, in another part of this class.
		static partial void LoadPartTables(Hashtable htDesc, Hashtable htCat, Hashtable htGetStr, Hashtable htForms, string locale);
	}
}
