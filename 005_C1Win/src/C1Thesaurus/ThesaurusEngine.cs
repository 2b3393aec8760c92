using System;
using System.IO;
using System.Globalization;
using System.Collections.Specialized;
using C1.Win.C1Spell;

namespace C1.Win.C1Thesaurus
{
	/// <summary>
	/// Reads the index of the main thesaurus file and looks up words in it.
	/// </summary>
	internal class ThesaurusEngine : DataFile
	{
		/// <summary>
		/// maxWordLength: most bytes read for one word. sampleCount: number of sampled index
		/// entries. maxBlockEntries: most 4-byte entries scanned for a word's end marker.
		/// entrySize: size of one index entry in bytes.
		/// </summary>
		private const int maxWordLength = 50;
		private const int sampleCount = 512;
		private const int maxBlockEntries = 128;
		private const int entrySize = 4;

		/// <summary>
		/// Initializes a new instance of the ThesaurusEngine class for the specified path.
		/// </summary>
		/// <param name="FilePath">The name of the file to open.</param>
		public ThesaurusEngine(string FilePath):base(FilePath)
		{
			// The sample index always has 512 slots, and ReadIndex fills all of them.
			samples = new ThesWordList(sampleCount);
		}

		private LanguageEnum tfLanguage = LanguageEnum.LangEnglish;
		private int indicesOffset = 0;
		private short tfVersion = 0;
		private ThesWordList samples = null;
		private int fileLength = 0;
		private bool IsThesLoaded = false;
		internal StemEntry currentQuery = null;
		private int iPosOffsetInFile = 0;

		public CheckMode Load()
		{
			CheckMode result = OpenForRead(true);
			// Errors are raised through ErrorRaised before the status is returned, so ErrorHandler
			// has already run when the caller sees it.
			if (result == CheckMode.CanNotFindFile)
			{
				ThesErrorEventArgs e1 = new ThesErrorEventArgs(ErrorTypeEnum.CanNotFindFile, "");
				OnThesError(e1);
				return result;
			}
			else if (result == CheckMode.CanNotOpenFile)
			{
				ThesErrorEventArgs e1 = new ThesErrorEventArgs(ErrorTypeEnum.CanNotOpenFile, "");
				OnThesError(e1);
				return result;
			}
			
			if (ReadIndex())
			{
				IsThesLoaded = true;
				return result;
			}
			else
			{
				IsThesLoaded = false;
				// ReadIndex has already raised the version or invalid-file error; the caller only
				// sees CanNotOpenFile.
				return CheckMode.CanNotOpenFile; // the Main Thesaurus File is cannot open
			}
		}

		public bool IsLoaded
		{
			get {return IsThesLoaded;}
		}

		/// <summary>
		/// Returns the position of the word's index block, or -1 if the word is absent. It first
		/// binary-searches the 512 samples, then scans linearly between neighbouring samples. A
		/// match is also stored for GetSynonyms.
		/// </summary>
		public int Find(string strChosenWord)
		{
			int sampleIndex = 0;
			string thesWordFromFile = "";
			iPosOffsetInFile = 0;

			strChosenWord = strChosenWord.Trim();
			strChosenWord = strChosenWord.ToLower(CultureInfo.InvariantCulture);
			
			bool isFound = samples.FindIndex(strChosenWord, out sampleIndex);
			// if found, return the position stored for this index entry
			if (isFound)
			{
				iPosOffsetInFile = (int)samples.GetOffset(sampleIndex);
				return iPosOffsetInFile;
			}
			//not found, get left and right boundarys for 2nd level search

			int leftStartPosition = (int) samples.GetOffset(sampleIndex);
			int rightStartPosition;
			// The last sample has no right neighbour, so the scan bound is one entry short of the
			// end of the file.
			if (sampleIndex < (sampleCount - 1))
			{
				rightStartPosition = (int) samples.GetOffset(sampleIndex + 1);
			}
			else
			{
				rightStartPosition = fileLength - entrySize;
			}
			isFound = false;
			
			while ( leftStartPosition < rightStartPosition)
			{
				// The stored position points at the end marker of the previous block; stepping one
				// 4-byte entry past it reaches the next word's block.
				leftStartPosition = leftStartPosition + entrySize;
				leftStartPosition = GetThesWordFromFile(leftStartPosition, out thesWordFromFile);

				if (string.Compare(strChosenWord, thesWordFromFile, true, CultureInfo.InvariantCulture) == 0)
				{ 
					//eureka, found it
					isFound = true;
					break;
				}
				else
				{
					// Words are stored in ascending order, so the first word that sorts after the
					// sought one ends the search.
					if (string.Compare(strChosenWord, thesWordFromFile, true, CultureInfo.InvariantCulture) < 0)	// if the left boundary word is bigger
					{
						isFound = false;
						break;
					}
				}
			}//while

			if (isFound)
			{
				iPosOffsetInFile = leftStartPosition;
			}

			if (!isFound)
			{
				return -1;
			}
			else
			{
				return iPosOffsetInFile;
			}
		}//Find

		private bool ReadIndex()
		{			
			// If the language byte sits at offset 123, the 4-byte index offset and the 2-byte
			// version end the header at 123 + 1 + 4 + 2 = 130, which the check below requires.
			int languageCode = ReadByte(123);
			indicesOffset = ReadInt32();
			// The stored index offset is one higher than the position used.
			indicesOffset--;
			
			tfVersion = ReadInt16();
			if (tfVersion != 1)
			{
				ThesErrorEventArgs e1 = new ThesErrorEventArgs(ErrorTypeEnum.WrongFileVersion, "");
				OnThesError(e1);
				return false;
			}
			
			int headerEnd = (int)GetBinaryPosition();
			if (headerEnd != 130)
			{
				ThesErrorEventArgs e1 = new ThesErrorEventArgs(ErrorTypeEnum.InvalidFile, "");
				OnThesError(e1);
				return false;
			}

			// Codes outside 0–8 leave the language at its English default.
			switch (languageCode)	// the language of the word in this file
			{
				case 0:
					tfLanguage = LanguageEnum.LangEnglish;
					break;
				case 1:
					tfLanguage = LanguageEnum.LangSpanish;
					break;
				case 2:
					tfLanguage = LanguageEnum.LangGerman;
					break;
				case 3:
					tfLanguage = LanguageEnum.LangFrench;
					break;
				case 4:
					tfLanguage = LanguageEnum.LangItalian;
					break;
				case 5:
					tfLanguage = LanguageEnum.LangDutch;
					break;
				case 6:
					tfLanguage = LanguageEnum.LangSwedish;
					break;
				case 7:
					tfLanguage = LanguageEnum.LangNorway;
					break;
				case 8:
					tfLanguage = LanguageEnum.LangIceland;
					break;
			}

			fileLength = (int)GetTextLength();
			int position = 0;
			string word = "";

			for (int i = 0; i < sampleCount; i++)
			{
				// Samples 512 evenly spaced positions. For example, an index area of 1,048,576
				// bytes gives a step of 2,048. Integer division leaves any remainder at the end
				// unsampled.
				position = i * ((fileLength - indicesOffset)/sampleCount) + indicesOffset;
				position = GetThesWordFromFile(position, out word);
				// A single unreadable sample fails the whole load.
				if (position < 0)
				{
					return false;
				}
				samples.SetWord(i, word);
				samples.SetOffset(i, position);
			}
			return true;
		}

		/// <summary>
		/// Reads the word stored at the given position and returns the position following its index entries,
		/// or -1 if no negative index entry was found.
		/// </summary>
		private int GetThesWordFromFile(int Position, out string RetWord)
		{
			int entry = 0;
			// The position is rounded up to a 4-byte boundary relative to indicesOffset, not the
			// file start. For example, with indicesOffset 1000, position 1006 becomes 1008.
			int temp = Position - indicesOffset;
			while (temp % entrySize != 0) temp++; // make sure offset is integer of 4
			Position = temp + indicesOffset;
			SeekBinary(Position);

			int IndexCnt = 0;
			// A word's block is a run of non-negative 32-bit entries closed by one negative entry.
			// No negative value within 128 entries is treated as a file error.
			for (IndexCnt = 0; IndexCnt < maxBlockEntries; IndexCnt++)
			{
				entry = ReadInt32();
				if (entry < 0) break;
			}//for
			
			if (IndexCnt == maxBlockEntries)	// a file error
			{
				RetWord = "";
				return -1;
			}

			// The end marker encodes the word's text offset as -(offset + 1), so -101 gives 100
			// and offset 0 stays distinguishable from the marker.
			int ThesWordOffset = entry* -1 - 1;

			byte[] thesWordFromFile;
			long CanUseNum = 0;
			thesWordFromFile = ReadBytesAt(ThesWordOffset, maxWordLength, out CanUseNum);
			RetWord = GetNullTerminatedString(thesWordFromFile, 0);
			RetWord = RetWord.Trim();
			// Returns the position of the end marker, which Find steps over.
			return Position + IndexCnt * entrySize;
		}

		/// <summary>
		/// Each byte becomes one char directly. A word with no zero byte within the first 50 bytes
		/// comes back as an empty string.
		/// </summary>
		private string GetNullTerminatedString(byte[] bytesStrFromFile, long Offset)
		{
			if ( Offset < 0 || Offset >= maxWordLength) throw new ArgumentException("Augument Out of Range");
			string retStr = "";
			bool found = false;
			for (int ii = 0 ; ii < maxWordLength; ii++)
			{
				if (bytesStrFromFile[Offset + ii] != 0)
				{
					retStr += ((char)bytesStrFromFile[Offset + ii]).ToString(CultureInfo.InvariantCulture);
				}
				else 
				{
					found = true;
					break;
				}
			}
			if (!found)
			{
				return "";
			}
			return retStr;
		}

		internal string BytesToString(byte[] bytes) 
		{
			string retStr = "";
			for (int ii = 0 ; ii < bytes.Length; ii++)
			{
				retStr = retStr + ((char)bytes[ii]).ToString(CultureInfo.InvariantCulture);
			}
			retStr = retStr.Trim();
			return retStr;
		}

		public StringCollection GetSynonyms(String strChosenWord)
		{
			// Zero means no match has been stored since the last call. The position is cleared
			// after use, so each call needs its own preceding Find.
			if (iPosOffsetInFile == 0)  return null;	//not found
			currentQuery = new StemEntry(strChosenWord, iPosOffsetInFile);
			iPosOffsetInFile = 0;
			
			bool loaded = currentQuery.LoadDerivedWords(this);
			if (!loaded)	return null;			
			
			return currentQuery.GetWords();
		}

		public LanguageEnum Language
		{
			get {return tfLanguage;}
		}// return the language of the words in the file

		public short Version
		{
			get {return tfVersion;}
		}// return version of the thesaurus file

		/// <summary>
		/// Occurs when an error is found while loading the thesaurus file.
		/// </summary>
		public event ThesErrorEventHandler ErrorRaised;

		/// <summary>
		/// Called to raise the ErrorRaised event.
		/// </summary>
		/// <param name="e">A ThesErrorEventArgs object that contains event data</param>
		public virtual void OnThesError(ThesErrorEventArgs e)
		{
			if (ErrorRaised != null) ErrorRaised(this, e);
		}
	}
}//namespace
