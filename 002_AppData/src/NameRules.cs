namespace App.Data
{
	/// <summary>The rule a schema object's name follows: a letter or "_" first, then letters, digits or "_".</summary>
	internal class NameRules
	{
		private NameRules() {}

		internal static bool IsValidName(string name)
		{
			if (name == null || name.Length == 0 || !NameGenerator.IsIdentifierStart(name[0]))
				return false;
			foreach (char c in name)
			{
				if (!NameGenerator.IsIdentifierPart(c))
					return false;
			}
			return true;
		}
	}
}
