/*
 * Checks that NameGenerator makes valid names not found in an existing list, lets a NameConflict
 * handler reject or replace candidates, and reads bracketed or bare names from text at a position
 * passed by reference.
 */
using System.Collections;
using App.Data;
using Xunit;

namespace AppData.Tests
{
	public class NameGeneratorTests
	{
		[Fact]
		public void MakesValidUniqueNames()
		{
			NameGenerator generator = new NameGenerator();
			ArrayList existing = new ArrayList(new string[] { "_a_b", "Orders", "Orders1" });

			// The digit and the space in "1a b" each become underscores, giving _a_b. That name is
			// taken, so 1 is appended.
			Assert.Equal("_a_b1", generator.GenerateName("1a b", true, existing, null));
			// Names clash without regard to case, and the counter goes on the base name.
			Assert.Equal("ORDERS2", generator.GenerateName("ORDERS", false, existing, null));
			Assert.Equal("Unnamed", generator.GenerateName("", true, existing, null));
			Assert.Equal("Customers", generator.GenerateName("Customers", true, existing, null));
		}

		[Fact]
		public void ConflictHandlerCanRejectOrRenameOnTheFirstAttempt()
		{
			NameGenerator generator = new NameGenerator();
			object seen = null;
			generator.NameConflict += delegate(object sender, NameConflictEventArgs e)
			{
				seen = e.UserData;
				if (e.Name == "Reserved")
					e.Accepted = false;
				if (e.Name == "Old" && e.FirstAttempt)
				{
					e.Accepted = false;
					e.Name = "New";
				}
			};

			Assert.Equal("Reserved1", generator.GenerateName("Reserved", true, null, "data"));
			Assert.Equal("data", seen);
			// When the handler rejects and renames on the first attempt, New is returned with no
			// counter.
			Assert.Equal("New", generator.GenerateName("Old", true, null, null));
		}

		[Fact]
		public void ParsesBracketedAndBareNames()
		{
			int position = 0;
			// Inside brackets a backslash escapes the closing bracket. Position ends just past the
			// real closing bracket, at index 17.
			Assert.Equal("Order] Details", NameGenerator.ParseBracketedName(@"[Order\] Details] x", ref position));
			Assert.Equal(17, position);

			position = 0;
			Assert.Equal("abc", NameGenerator.ParseBracketedName("abc def", ref position));
			Assert.Equal(3, position);
			Assert.Equal(4, NameGenerator.SkipWhitespace("abc def", position));
		}
	}
}
