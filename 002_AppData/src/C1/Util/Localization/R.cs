using System;
using System.ComponentModel;

namespace C1.Util.Localization
{
	/// <summary>
	/// Localized description of a member: the key is looked up through C1Localizer,
	/// the given text is used when the tables hold no entry for it.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class RAttribute : C1DescriptionAttribute
	{
		public RAttribute(string key, string description) : base(key, description) {}
	}

	/// <summary>
	/// Localized category of a member, looked up through C1Localizer.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class SAttribute : C1CategoryAttribute
	{
		public SAttribute(string category) : base(category) {}
	}

	/// <summary>
	/// Localized description of a member (same lookup as <see cref="RAttribute"/>).
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class LocalizableDescriptionAttribute : C1DescriptionAttribute
	{
		public LocalizableDescriptionAttribute(string key, string description) : base(key, description) {}
	}

	/// <summary>
	/// Localized category of a member (same lookup as <see cref="SAttribute"/>).
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class LocalizableCategoryAttribute : C1CategoryAttribute
	{
		public LocalizableCategoryAttribute(string category) : base(category) {}
	}

	/// <summary>
	/// Translates user interface texts; a text with no translation is returned as it is.
	/// </summary>
	internal sealed class T
	{
		private T() {}

		public static string Translate(string text)
		{
			string s = C1Localizer.GetString(text);
			return s == null ? text : s;
		}
	}
}
