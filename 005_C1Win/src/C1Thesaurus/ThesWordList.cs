using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Collections.Specialized;
using C1.Win;
using C1.Win.C1Spell;

namespace C1.Win.C1Thesaurus 
{
	/// <summary>
	/// List of thesaurus words.
	/// </summary>
	internal class ThesWordList : C1.Win.C1Spell.EntryTable
	{
		/// <summary>
		/// Constructor for the ThesWordList class
		/// </summary>
		/// <param name="iSize">int - the size of the list</param>
		public ThesWordList(int iSize) : base(iSize)
		{
			// Every entry's end position starts at zero; count and entries come from the base
			// table.
			for (int pos = 0; pos < count; ++pos)
				entries[pos].EndPos = 0;
		}
	}
}

namespace C1.Win.C1Spell
{
	/// <summary>
	/// 
	/// WordItem class encapsulated the Word's string , start position and end position.
	/// </summary>
	internal class WordItem : IComparable
	{
		#region Class Constructors

		/// <summary>
		/// Constructor.
		/// </summary>
		public WordItem()
		{
			WordText    = "";
			StartIndex  = 0;
			EndIndex    = 0;
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="word">The string of the word to be initialized with.</param>
		public WordItem(string word)
		{
			WordText    = word;
			StartIndex  = 0;
			EndIndex    = 0;
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="word">The string of the word to be initialized with.</param>
		/// <param name="startPos">The start position of the word to be initialized with.</param>
		public WordItem(string word, long startPos)
		{
			// Only the start is checked here; the end position is set to zero.
			if (startPos < 0)
				throw (new ArgumentException("Augument Out of Range"));

			WordText    = word;
			StartIndex  = startPos;
			EndIndex    = 0;
		}

		/// <summary>
		/// WordItem Constructor (string, long, long)
		/// </summary>
		/// <param name="word">string - the word to be created</param>
		/// <param name="startPos">long - the beginning position</param>
		/// <param name="endPos">long - the end position</param>
		public WordItem(string word, long startPos, long endPos)
		{
			// Both positions must be zero or more, but end is not checked against start.
			if (startPos < 0 || endPos < 0)
				throw (new ArgumentException("Augument Out of Range"));

			WordText    = word;
			StartIndex  = startPos;
			EndIndex    = endPos;
		}

		#endregion



		#region Public Properties

		/// <summary>
		/// Public access for the word string
		/// </summary>
		public string Word
		{
			get
			{
				return WordText;
			}
			set
			{
				WordText = value;
			}
		}

		/// <summary>
		/// Public access for the start positions of the word.
		/// </summary>
		public long StartPos
		{
			get
			{
				return StartIndex;
			}
			set
			{
				if (value < 0 )
					throw (new ArgumentException("Augument Out of Range"));
				else
					StartIndex = value;
			}
		}

		/// <summary>
		/// Public access for the end position of the word.
		/// </summary>
		public long EndPos
		{
			get
			{
				return EndIndex;
			}
			set
			{
				if (value < 0 )
					throw (new ArgumentException("Augument Out of Range"));
				else
					EndIndex = value;
			}
		}

		#endregion


		#region Public Functions

		/// <summary>
		/// Compares the words.
		/// </summary>
		/// <param name="wordItem"></param>
		/// <returns></returns>
		public int CompareWord(WordItem wordItem)
		{
			// Case is ignored using the invariant culture, so "Word" and "word" compare equal and
			// sort together.
			return string.Compare (Word, wordItem.Word, true, System.Globalization.CultureInfo.InvariantCulture);
		}

		int IComparable.CompareTo(object obj)
		{
			// Throws InvalidCastException if the other object is not a WordItem; a null argument
			// fails when its Word is read.
			return CompareWord((WordItem) obj);
		}

		#endregion

		#region Protected Properties

		protected string    WordText;
		protected long      StartIndex;
		protected long      EndIndex;

		#endregion
	}
}


namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// This class extends C1Spell's WordItem.
	/// </summary>
	internal class StemEntry : C1.Win.C1Spell.WordItem
	{
		#region Private Constants

		/// <summary>
		/// Constant to determine the buffer length for the strings
		/// </summary>
		private const int THES_REPLACE_DATA_LENGTH = 50;

		/// <summary>
		/// Size of one index entry in bytes
		/// </summary>
		private const int THES_ENTRY_SIZE  = 4;

		#endregion

		#region Class Constructors

		/// <summary>
		/// Constructor.
		/// </summary>
		public StemEntry(string word, long startPos) : base(word, startPos)
		{
			// End position is always reset here, whatever the base constructor set.
			EndIndex		= 0;
			_rootPosNum	    = 0;
			_replacements   = new System.Collections.Specialized.StringCollection();
		}

		/// <summary>
		/// Constructor(C1Spell.WordItem)
		/// </summary>
		/// <param name="wordItem">a C1Spell Worditem</param>
		public StemEntry (C1.Win.C1Spell.WordItem wordItem)
		{
			WordText		= wordItem.Word;
			StartIndex		= wordItem.StartPos;
			EndIndex		= 0;
			_rootPosNum		= 0;
			_replacements	= new System.Collections.Specialized.StringCollection();
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Public accessor for the root position number
		/// </summary>
		public int RootPosNum
		{
			get
			{
				return _rootPosNum;
			}
			set
			{
				// Only zero or negative values are accepted; any positive value throws.
				if ( value > 0)
					throw (new ArgumentException("RootPosNum can not be positive."));
				else
					_rootPosNum = value;
			}
		}

		#endregion

		#region Public Functions

		/// <summary>
		/// Public accessor for the collected words
		/// </summary>
		/// <returns>System.Collections.Specialized.StringCollection</returns>
		public System.Collections.Specialized.StringCollection GetWords()
		{
			return _replacements;
		}

		/// <summary>
		/// Public accessor for the number of collected words
		/// </summary>
		/// <returns>int</returns>
		public int CountWords()
		{
			return _replacements.Count;
		}

		/// <summary>
		/// Finds the root position from the offset information.
		/// </summary>
		/// <param name="thesFile">ThesaurusEngine - the thesaurus file object</param>
		/// <returns>int</returns>
		public int FindRootPosition (ThesaurusEngine thesFile)
		{
			if (!thesFile.IsLoaded)
				throw (new Exception("ThesFile is not initialized."));

			int		offsetInfoPos;
			int		findPos;

			// StartIndex is used as a byte offset into the thesaurus file, so it must fit in an
			// int.
			offsetInfoPos = (int) StartIndex;

			findPos = thesFile.ReadInt32 (offsetInfoPos);

			// A zero or positive stored value means no root, reported as -1.
			if (findPos >= 0)
				return -1;
			else
			{
				// Negative values encode a root position as -(n + 1); for example -5 gives 4.
				return (findPos * (-1) - 1);
			}
		}

		/// <summary>
		/// Collects the derived words from the file.
		/// </summary>
		/// <param name="thesFile">ThesaurusEngine - the thesaurus file object</param>
		/// <returns>bool</returns>
		public bool LoadDerivedWords (ThesaurusEngine thesFile)
		{
			if (!thesFile.IsLoaded)
				throw (new Exception("ThesFile is not initialized."));

			int			findPos	= (int) StartIndex;
			int			wordOffset = 0;
			bool		isEOF	= false;

			while (! isEOF)
			{
				// Each pass moves forward 4 bytes before reading, so the first length is read at
				// StartIndex + 4.
				findPos += THES_ENTRY_SIZE;
				thesFile.SeekBinary(findPos);
				// Running off the end of the stream ends the list normally and still returns true.
				if (thesFile.IsBinaryEndOfStream ())
				{
					isEOF = true;
					break;
				}

				wordOffset = thesFile.ReadInt32 ();
				// A zero or negative value marks the end of the related-word list.
				if (wordOffset == 0 || wordOffset < 0) // 0 or negative offset
				{
					isEOF = true;
					break;
				}

				// The stored value is one more than the position passed on to ReadBytesAt.
				wordOffset--;
				byte[]	replaceData;
				long	dataLen = 0;
				string	line = "";

				//	Max replace data string length = 50
				replaceData = thesFile.ReadBytesAt (wordOffset, THES_REPLACE_DATA_LENGTH, out dataLen);

				// An empty read stops at once with false; words read so far stay in the
				// collection.
				if (dataLen > 0)
				{
					line = thesFile.BytesToString(replaceData);
					_replacements.Add (line);
				}
				else			// on dataLen <= 0
					return false;
			} // while (! isEOF)

			return true;
		}

		#endregion

		/// <summary>
		///	The root position number and the collected words.
		/// </summary>
		private int              _rootPosNum;
		private System.Collections.Specialized.StringCollection _replacements;
	}
}

namespace C1.Win.C1Spell
{
	/// <summary>
	/// 
	/// Utility class encapsulated all string and char manipulation.
	/// </summary>
	internal class TextUtil
	{
		/// <summary>
		/// Utility function for swapping 2 characters within the string.
		/// A new string is created and returned.
		/// </summary>
		/// <param name="str">The original string</param>
		/// <param name="s1">The 1st character position to be swapped</param>
		/// <param name="s2">The 2nd character position to be swapped</param>
		/// <returns>A new string with swapped characters.</returns>
		public static string SwapChars(string str, int s1, int s2)
		{
			// Throws on out-of-range positions; s1 equal to s2 returns an unchanged copy.
			if (s1 >= str.Length || s2 >= str.Length || s1 < 0 || s2 < 0)
				throw (new System.ArgumentException("Augument Out of Range"));

			char[] cArray = str.ToCharArray();

			char c = cArray [s1];
			cArray[s1] = cArray[s2];
			cArray[s2] = c;
		
			return CharsToString (cArray, 0);
		}

		/// <summary>
		/// Replace a char in the string at specified positon with a new char.
		/// Create and return a new string.
		/// </summary>
		/// <param name="str">The original string to be changed.</param>
		/// <param name="pos">The postion of the char in the string to be replaced.</param>
		/// <param name="ch">The new char.</param>
		/// <returns>The new string.</returns>
		public static string ReplaceCharAt(string str, int pos, int ch)
		{
			// pos must point at an existing char, so an empty string always throws.
			if (pos < 0 || pos > str.Length - 1)
				throw (new System.ArgumentException("Augument Out of Range"));

			char[] cArray = str.ToCharArray();
			cArray[pos] = (char) ch;
			return CharsToString (cArray, 0);
		}

		/// <summary>
		/// Create a new string by inserting a new char in the specified position.
		/// </summary>
		/// <param name="str">The original string.</param>
		/// <param name="pos">The position to be inserted.</param>
		/// <param name="ch">The new char.</param>
		/// <returns></returns>
		public static string InsertCharAt(string str, int pos, int ch)
		{
			if (pos < 0)  
				throw (new System.ArgumentException("Augument Out of Range"));
			// pos may equal Length, which appends the char at the end.
			if (pos > str.Length) 
				throw (new System.ArgumentException("Augument Out of Range"));
		
			string head;
			if (pos >= 1)  head = str.Substring(0, pos);
			else head = "";
			
			string tail;
			if (pos < str.Length)  tail = str.Substring (pos);
			else tail = "";
			
			return (head + ((char) ch).ToString(System.Globalization.CultureInfo.InvariantCulture) + tail);
		}

		/// <summary>
		/// Capitalize the string.
		/// </summary>
		/// <param name="str">The original string.</param>
		/// <returns>The new cap string.</returns>
		public static string Capitalize(string str)
		{
			string result = str.ToLower(System.Globalization.CultureInfo.InvariantCulture);
            // Throws on an empty string, because Substring(0, 1) needs at least one char.
            string firstLet = result.Substring(0,1).ToUpper(System.Globalization.CultureInfo.InvariantCulture);
			return (firstLet + result.Substring(1));
		}

		/// <summary>
		/// Change the style of the string according to the style of the second param.
		/// If the first char of the second string is lower case, returns all lower case string.
		/// Else if first char of second string is upper case, return cap string.
		/// Else return orginal string
		/// </summary>
		/// <param name="str">The original string for change.</param>
		/// <param name="styleStr">The style reference for change.</param>
		/// <returns>String with new style.</returns>
		public static string MatchCase(string str, string styleStr)
		{
			// styleStr must be non-empty; digits or punctuation as its first char leave str
			// unchanged.
			char c = styleStr[0];
			if (char.IsLower(c)) return str.ToLower(System.Globalization.CultureInfo.InvariantCulture);
			// Upper-case style gives "Word" form with only the first letter capitalized, not all
			// capitals.
			if (char.IsUpper(c)) return Capitalize (str);

			return str;
		}

		/// <summary>
		/// Create a string from an array of chars.
		/// </summary>
		/// <param name="chars">The char array.</param>
		/// <param name="start">The position to start</param>
		/// <returns></returns>
		public static string CharsToString (char[] chars, int start)
		{
			string str = "";
			// Builds by repeated concatenation, so cost grows with the square of the length.
			for (int i = start; i < chars.Length; i++)
				str += chars[i].ToString(System.Globalization.CultureInfo.InvariantCulture);

			return str;
		}

		/// <summary>
		/// Replace a string in the orginal string at the position with a new string.
		/// </summary>
		/// <param name="str">The orginal string.</param>
		/// <param name="pos">The position to be replaced.</param>
		/// <param name="subStr">The string to replace.</param>
		/// <param name="newSubStr">The replacement.</param>
		/// <returns></returns>
		public static string ReplaceAt(string str, int pos, string subStr, string newSubStr)
		{
			// pos + subStr.Length must not pass the end of str; subStr is only used for its
			// length.
			string front	= str.Substring (0, pos);
			int len			= subStr.Length;
			string back		= str.Substring (pos + len);
			
			return front + newSubStr + back;	 
		}

		/// <summary>
		/// Replace a string in the orginal string at the postion with a new string
		/// The replacement will be executed after the specified position.
		/// </summary>
		/// <param name="str">The original string</param>
		/// <param name="pos">The postion to start</param>
		/// <param name="subStr">The string to be replaced</param>
		/// <param name="newSubStr">The replacement</param>
		/// <returns></returns>
		public static string ReplaceInSuffix (string str, int pos, string subStr, string newSubStr)
		{
			string front = str.Substring(0, pos);
			string back = str.Substring(pos);

			// Every match after pos is replaced, not only the first.
			back = back.Replace(subStr, newSubStr);
			
			return front + back;
		}

		/// <summary>
		/// Verify if a string is already in the string list.
		/// If not, append to the string list.
		/// </summary>
		/// <param name="strList">The string list</param>
		/// <param name="str">The string for searching in list.</param>
		/// <param name="isCaseInsensitive">Indicates whether the comparison ignores case.</param>
		/// <returns></returns>
		public static bool AddIfAbsent (System.Collections.Specialized.StringCollection strList, string str, bool isCaseInsensitive)
		{
			bool found = false;
			if (isCaseInsensitive)
			{
				string compStr;
				System.Collections.Specialized.StringEnumerator ms = strList.GetEnumerator();
				while(ms.MoveNext())
				{
					compStr = ms.Current;
					if (string.Compare (compStr, str, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
					{
						found = true;
						break;
					}
				}
			}
			else found = strList.Contains(str);
			
			if (!found)
			{
				strList.Add (str);
				return true;
			}
			else return false;
		}

		/// <summary>
		/// Get the string begin from the start of the specified string util first space or the end of the string.
		/// The return string is either a word or a specail sysmbol.
		/// </summary>
		/// <param name="str"></param>
		/// <returns></returns>
		public static string FirstWord(string str)
		{
			str = str.Trim();
			if (str == "") return str;

			int i = 0;
			while (true)
			{
				// The length check comes last, so a one-char string stops at i = 0 before the
				// final adjustment.
				if (str[i] == ' ' || str[i] == ',' || str[i] == '.' || 
					str[i] == '?'|| i >= str.Length - 1 ) break;

				i++;
			}
			// Reaching the last char without a separator takes the whole string; a separator in
			// the last place is also kept.
			if (i == str.Length - 1) i++;

			return str.Substring (0, i).Trim();
		}

		/// <summary>
		/// Search for the special word in the special words array using binary search
		/// </summary>
		/// <param name="wordArray">the sorted wordArray</param>
		/// <param name="wordArraySize">wordArray.Length</param>
		/// <param name="word">the word object to be found</param>
		/// <returns>bool</returns>
		public static bool ContainsSortedUpper (string[] wordArray, int wordArraySize, string word)
		{
            word = word.ToUpper(System.Globalization.CultureInfo.InvariantCulture);

            // wordArray must be sorted in upper case under the default comparer, or the search
            // gives wrong results.
            if (Array.BinarySearch(wordArray, 0, wordArraySize, word, null) < 0)
                return false;

				return true;
		}

		/// <summary>
		/// Search for the word in the words list using full compare
		/// </summary>
		/// <param name="strCol">The worda list recieved as a StringCollection</param>
		/// <param name="word">The word object to be found</param>
		/// <param name="isCaseInsensitive">Tru - > case insensative</param>
		/// <returns>bool</returns>
		public static bool ContainsWord (StringCollection strCol, string word, bool isCaseInsensitive)
		{
			if (isCaseInsensitive)
			{
				string compWord;
				System.Collections.Specialized.StringEnumerator ms = strCol.GetEnumerator();
				while(ms.MoveNext())
				{
					compWord = ms.Current;
					if (string.Compare (compWord, word, true, System.Globalization.CultureInfo.InvariantCulture) == 0)

					{
						return true;
					}
				}

				return false;
			}
			else return strCol.Contains(word);

			
		}

		/// <summary>
		/// Returns the number of line feeds in the string
		/// </summary>
		/// <param name="str">the string to be measured</param>
		/// <returns>int</returns>
		public static int CountLines (string str)
		{
			int			strLen = str.Length;
			int			lineCount = 0;

			for (int i = 0; i < strLen; i++)
			{
				if (str[i] == '\n')
					lineCount++;
			}
	
			return lineCount;
		}

		/// <summary>
		/// Returns the line at the end of the string
		/// </summary>
		/// <param name="str">the string to be measured</param>
		/// <returns></returns>
		public static string LastLine (string str)
		{
			
			int strLen = str.Length;
			if (strLen < 1)
				return "";
			if (strLen == 1)
				return str;

			int pos = 0;
		
			pos = strLen - 1;
			// When no newline is found the loop ends with pos at -1, so Substring(0) returns the
			// whole string.
			for (; pos >= 0; pos--)
			{
				if (str[pos] == '\n') break;
			} 
			// A newline at index 0 returns the whole string, newline included.
			if (pos == 0) return str;
			else return str.Substring (pos + 1);
		}

		/// <summary>
		/// Used to verify if a certin char is in the string.
		/// </summary>
		/// <param name="str"></param>
		/// <param name="c"></param>
		/// <returns></returns>
		public static bool ContainsChar (string str, char c)
		{
			for (int i = 0; i < str.Length; i++)
			{
				if (str[i] == c)
					return true;
			}

			return false;
		}
	}
}
