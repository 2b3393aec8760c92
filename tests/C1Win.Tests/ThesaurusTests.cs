/*
 * Tests a thesaurus component and its engine: a refused licence, lookups in binary thesaurus files
 * that the tests write to temporary paths, load errors, the dialog-settings converter, and
 * localized descriptions and string tables. The file tests follow one order: write a file with
 * WriteThesFile, build a ThesaurusEngine on its path, call Load, query Find and GetSynonyms, then
 * Close and delete the file in a finally block. The only state shared between tests is the static
 * field that the finalizer test sets.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using C1.Util.Localization;
using C1.Win.C1Spell;
using C1.Win.C1Thesaurus;
using Xunit;

namespace C1Win.Tests
{
	public class ThesaurusTests
	{
		// Keeps the half-built component that its finalizer sees. The test host, unlike a
		// program, lives on when a finalizer throws, so the test disposes the component itself.
		class RefusedThesaurus : C1Thesaurus
		{
			/// <summary>
			/// Static, so the object outlives the failed constructor; the finalizer stores itself
			/// here, which makes the instance reachable again for the test to dispose.
			/// </summary>
			internal static RefusedThesaurus Finalized;
			~RefusedThesaurus() { Finalized = this; }
		}

		[Fact]
		public void ConstructorRefusesTheLicenceAndTheHalfBuiltComponentDisposes()
		{
			// Refused on a thread of its own, so no stack still holds the component when the
			// collector runs its finalizer.
			bool refused = false;
			System.Threading.Thread thread = new System.Threading.Thread(() =>
			{
				// The constructor is expected to throw LicenseException, so nothing references the
				// object once the thread ends.
				try { new RefusedThesaurus(); }
				catch (LicenseException) { refused = true; }
			});
			thread.Start();
			thread.Join();
			Assert.True(refused);
			// Finalization is not prompt, so the test tries up to ten rounds of collect and wait
			// and stops as soon as the finalizer has run.
			for (int i = 0; i < 10 && RefusedThesaurus.Finalized == null; i++)
			{
				GC.Collect();
				GC.WaitForPendingFinalizers();
			}
			Assert.NotNull(RefusedThesaurus.Finalized);
			RefusedThesaurus.Finalized.Dispose();
		}

		// Writes a thesaurus file in the format ThesaurusEngine reads: a 130-byte header, the
		// text records, then the index of Int32 markers (-(headword offset + 1)) each followed by
		// pointers (synonym offset + 1), closed by a sentinel headword.
		static string WriteThesFile(byte language, short version, SortedDictionary<string, string[]> entries)
		{
			MemoryStream ms = new MemoryStream();
			// Reserves the 130-byte header as zeros; the language, index start and version are
			// written into it only after the index is known.
			ms.Write(new byte[130], 0, 130);
			List<int> index = new List<int>();
			var all = new List<KeyValuePair<string, string[]>>(entries);
			// The sentinel headword has no synonyms and comes after the caller's entries, so the
			// index always ends with a marker.
			all.Add(new KeyValuePair<string, string[]>("zzzz end", new string[0]));
			foreach (var entry in all)
			{
				// Each Int32 that PeekChar may meet must start with an ASCII byte.
				index.Add(-(Place(ms, Encoding.ASCII.GetBytes(entry.Key + "\0"), r => r == 0 || r >= 129) + 1));
				// Example for a headword at offset 200: the marker is -201, whose low byte is 55,
				// an ASCII value. Synonyms are padded with spaces to at least 50 characters.
				foreach (string synonym in entry.Value)
					index.Add(Place(ms, Encoding.ASCII.GetBytes(synonym.PadRight(50)), r => r <= 127) + 1);
			}
			// The index begins right after the last text record, and this offset plus one goes
			// into the header.
			int indexStart = (int)ms.Length;
			BinaryWriter w = new BinaryWriter(ms);
			foreach (int i in index) w.Write(i);
			// BinaryWriter sizes give the header layout: the language byte at 123, the Int32 index
			// start plus one at 124 to 127, and the Int16 version at 128 to 129, which fills the
			// 130 bytes exactly.
			ms.Position = 123;
			w.Write(language);
			w.Write(indexStart + 1);
			w.Write(version);
			// A GUID in the name keeps the files of separate calls apart; each caller deletes its
			// own file.
			string path = Path.Combine(Path.GetTempPath(), "c1thes_" + Guid.NewGuid().ToString("N") + ".the");
			File.WriteAllBytes(path, ms.ToArray());
			return path;
		}

		/// <summary>
		/// Pads with spaces until fits accepts (length + 1) mod 256, then writes data there and
		/// returns its offset. Example with the synonym rule: length 254 gives 255, which is
		/// rejected, so one space is added; length 255 gives 0, which is accepted, so the offset is
		/// 255.
		/// </summary>
		static int Place(MemoryStream ms, byte[] data, Func<long, bool> fits)
		{
			while (!fits((ms.Length + 1) % 256)) ms.WriteByte((byte)' ');
			int offset = (int)ms.Length;
			ms.Write(data, 0, data.Length);
			return offset;
		}

		static SortedDictionary<string, string[]> SampleEntries()
		{
			// The comparer ignores case, so the headwords are written in case-insensitive
			// invariant order.
			var entries = new SortedDictionary<string, string[]>(StringComparer.Create(CultureInfo.InvariantCulture, true));
			entries.Add("big", new[] { "large", "huge", "vast" });
			entries.Add("fast", new[] { "quick", "rapid" });
			entries.Add("happy", new[] { "glad", "cheerful", "content" });
			entries.Add("small", new[] { "little", "tiny" });
			entries.Add("zebra", new[] { "striped horse" });
			return entries;
		}

		[Fact]
		public void EngineFindsEachHeadwordAndReturnsItsSynonymsLanguageAndVersion()
		{
			var entries = SampleEntries();
			string path = WriteThesFile(3, 1, entries);
			ThesaurusEngine engine = new ThesaurusEngine(path);
			try
			{
				Assert.Equal(CheckMode.OK, engine.Load());
				Assert.True(engine.IsLoaded);
				// The language byte 3 written above is expected to read back as LangFrench.
				Assert.Equal(LanguageEnum.LangFrench, engine.Language);
				Assert.Equal(1, engine.Version);
				foreach (var entry in entries)
				{
					// The headword is still found when it is upper-cased and surrounded by spaces;
					// a hit returns a positive value and a miss returns -1.
					Assert.True(engine.Find(" " + entry.Key.ToUpperInvariant() + " ") > 0, entry.Key);
					StringCollectionAssert(entry.Value, engine.GetSynonyms(entry.Key));
				}
				// Words that fall between headwords, before the first one, and after the sentinel
				// all return -1.
				Assert.Equal(-1, engine.Find("medium"));
				Assert.Equal(-1, engine.Find("aardvark"));
				Assert.Equal(-1, engine.Find("zzzzz"));
				Assert.Null(engine.GetSynonyms("medium"));
			}
			finally
			{
				engine.Close();
				File.Delete(path);
			}
		}

		[Fact]
		public void EngineFindsWordsBetweenTheSamplesOfALargeIndex()
		{
			// 400 blocks of three entries make an index larger than the 512 samples, so a lookup
			// goes through the sampled binary search and then scans between two samples.
			var entries = new SortedDictionary<string, string[]>(StringComparer.Create(CultureInfo.InvariantCulture, true));
			for (int i = 0; i < 400; i++)
				entries.Add("w" + (i * 2).ToString("D4"), new[] { "a" + i, "b" + i });
			string path = WriteThesFile(0, 1, entries);
			ThesaurusEngine engine = new ThesaurusEngine(path);
			try
			{
				Assert.Equal(CheckMode.OK, engine.Load());
				for (int i = 0; i < 400; i++)
				{
					Assert.True(engine.Find("w" + (i * 2).ToString("D4")) > 0, "w" + (i * 2));
					StringCollectionAssert(new[] { "a" + i, "b" + i }, engine.GetSynonyms("w" + (i * 2)));
					Assert.Equal(-1, engine.Find("w" + (i * 2 + 1).ToString("D4")));
				}
			}
			finally
			{
				engine.Close();
				File.Delete(path);
			}
		}

		static void StringCollectionAssert(string[] expected, System.Collections.Specialized.StringCollection actual)
		{
			// Copies the collection into an array so that xUnit compares both the contents and the
			// order.
			string[] got = new string[actual.Count];
			actual.CopyTo(got, 0);
			Assert.Equal(expected, got);
		}

		static List<ErrorTypeEnum> LoadErrors(string path, out CheckMode result)
		{
			List<ErrorTypeEnum> errors = new List<ErrorTypeEnum>();
			ThesaurusEngine engine = new ThesaurusEngine(path);
			// The handler is attached before Load, so every error raised during the load is
			// recorded in order.
			engine.ErrorRaised += (s, e) => errors.Add(e.ErrorType);
			result = engine.Load();
			// Every caller of this helper expects the load to fail.
			Assert.False(engine.IsLoaded);
			engine.Close();
			return errors;
		}

		[Fact]
		public void MissingFileGivesCanNotFindFile()
		{
			CheckMode result;
			var errors = LoadErrors(Path.Combine(Path.GetTempPath(), "no_such_thesaurus.the"), out result);
			Assert.Equal(CheckMode.CanNotFindFile, result);
			Assert.Equal(new[] { ErrorTypeEnum.CanNotFindFile }, errors.ToArray());
		}

		[Fact]
		public void WrongVersionGivesWrongFileVersion()
		{
			string path = WriteThesFile(0, 2, SampleEntries());
			try
			{
				CheckMode result;
				var errors = LoadErrors(path, out result);
				// For a wrong version, the returned result is CanNotOpenFile while the event names
				// the cause.
				Assert.Equal(CheckMode.CanNotOpenFile, result);
				Assert.Equal(new[] { ErrorTypeEnum.WrongFileVersion }, errors.ToArray());
			}
			finally
			{
				File.Delete(path);
			}
		}

		[Fact]
		public void DialogPropertyConverterTurnsSettingsToTextAndBack()
		{
			DialogProperty dp = new DialogProperty();
			dp.Title = "Synonyms";
			dp.Font = new Font(FontFamily.GenericSansSerif, 10f);
			dp.Location = new Point(40, 25);
			TypeConverter converter = TypeDescriptor.GetConverter(typeof(DialogProperty));
			// The text form is a list of key=value pairs that starts with the title, and
			// converting it back must restore the title, font name and size, and location.
			string text = converter.ConvertToString(dp);
			Assert.StartsWith("Title=Synonyms,Font=", text);
			DialogProperty back = (DialogProperty)converter.ConvertFromString(text);
			Assert.Equal("Synonyms", back.Title);
			Assert.Equal(dp.Font.Name, back.Font.Name);
			Assert.Equal(10f, back.Font.Size);
			Assert.Equal(new Point(40, 25), back.Location);
		}

		[Fact]
		public void PropertiesReadTheirDescriptionsAndCategoriesThroughTypeDescriptor()
		{
			PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(typeof(C1Thesaurus));
			Assert.Equal("Sets or returns the fully qualified filename of the main thesaurus file.", properties["MainThesFile"].Description);
			Assert.Equal("Misc", properties["MainThesFile"].Category);
			Assert.Equal("Sets or returns the title, font and location of the synonym dialog box.", properties["DialogProp"].Description);
			Assert.Equal("Dialog", properties["DialogProp"].Category);
		}

		[Fact]
		public void TablesAreFilledForOtherCulturesOnly()
		{
			Hashtable desc = new Hashtable(), cat = new Hashtable(), str = new Hashtable(), forms = new Hashtable();
			// For en-US nothing is added; for de-DE the test expects each table to map the English
			// text to itself, and the forms table to hold a nested table for each form name.
			StringTables.InitTables(desc, cat, str, forms, "en-US");
			Assert.Equal(0, desc.Count + cat.Count + str.Count + forms.Count);
			StringTables.InitTables(desc, cat, str, forms, "de-DE");
			Assert.Equal("Returns the version the current main thesaurus file.", desc["Returns the version the current main thesaurus file."]);
			Assert.Equal("Dialog", cat["Dialog"]);
			Assert.Equal("(No Synonyms)", str["(No Synonyms)"]);
			Assert.Equal("Looked Up:", ((Hashtable)forms["AutoDlg"])["Looked Up:"]);
			Assert.Equal("Options...", Localizer.GetString("Options..."));
			// An unknown key comes back as itself, and it has no description.
			Assert.Equal("no such key", C1Localizer.GetString("no such key"));
			Assert.Null(C1Localizer.GetStringDescription("no such key"));
		}
	}
}
