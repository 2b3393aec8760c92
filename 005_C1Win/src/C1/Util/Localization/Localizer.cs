using System;
using System.Collections;

namespace C1.Util.Localization
{
	/// <summary>
	/// The name under which C1Thesaurus reads its texts: the same lookup as C1Localizer.GetString.
	/// </summary>
	internal class Localizer
	{
		internal static string GetString(string key)
		{
			return C1Localizer.GetString(key);
		}
	}

	/// <summary>
	/// Description attribute whose text is looked up in the description table.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class DescriptionAttribute : C1DescriptionAttribute
	{
		public DescriptionAttribute(string key) : base(key)
		{
		}
	}

	/// <summary>
	/// Category attribute whose name is looked up in the category table.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class CategoryAttribute : C1CategoryAttribute
	{
		public CategoryAttribute(string name) : base(name)
		{
		}
	}

	internal partial class StringTables
	{
		// This part's tables are the ones LocalizationTables fills.
		static partial void LoadPartTables(Hashtable htDesc, Hashtable htCat, Hashtable htGetStr, Hashtable htForms, string locale)
		{
			LocalizationTables.LoadStringsForCulture(htDesc, htCat, htGetStr, htForms, locale);
		}
	}
}
