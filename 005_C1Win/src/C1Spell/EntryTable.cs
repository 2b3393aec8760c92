/*
 * Holds a fixed number of WordItem entries in word order and finds words in them by binary search.
 * The sized constructor fills every slot with a new WordItem, and the setters then write fields in
 * place. Each indexed accessor rejects an index outside 0..Count-1 with ArgumentException.
 * FindIndex and BinarySearch use WordItem.CompareWord and, on a miss, report the nearest lower
 * slot, which ThesaurusEngine.Find uses as the left bound of its file scan; IndexOfEntry uses
 * Array.BinarySearch instead. Both searches give correct answers only when the entries are sorted.
 */
using System;

namespace C1.Win.C1Spell
{
	/// <summary>
	/// Array of word entries with binary search by word.
	/// </summary>
	internal class EntryTable
	{			
		protected int count;					// number of entries in the array
		protected WordItem[] entries;				// element data

		/// <summary>
		/// Default Constructor.
		/// </summary>
		public EntryTable()
		{
			count = 0;
			// With no array, Count is 0, so every indexed accessor throws and IndexOfEntry returns
			// ~0, which is -1.
			entries = null;
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		public EntryTable(int iSize)
		{
			if (iSize < 0) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}

			count = iSize;
			entries = new WordItem[count];
			for (int i = 0; i < count; i++)
			{
				entries[i] = new WordItem();
			}			
		}// constructor
		
		#region index property
		public int Count
		{
			get {return count;}
		}		
		
		public WordItem GetEntry(int index)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}

			return entries[index];
		}	

		public string GetWord(int index)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}

			return entries[index].Word;
		}
		public long GetOffset(int index)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}
			return entries[index].StartPos;
		}
		public long GetSize(int index)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}
			// Returns EndPos, which SetEntryData and SetSize fill from their wordLength argument.
			return entries[index].EndPos;
		}
		public void SetEntry(int index, WordItem value)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}
			entries[index] = value;
		}
		public void SetEntryData(int index, string word, long offset,
			long wordLength)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}
			entries[index].Word = word;
			entries[index].StartPos = offset;
			entries[index].EndPos = wordLength;
		}	
		public void SetWord(int index, string word)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}
			entries[index].Word = word;
		}
		public void SetOffset(int index, long offset)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}
			entries[index].StartPos = offset;
		}
		public void SetSize(int index, long wordLength)
		{
			if (index < 0 || index >= count) 
			{
				throw(new ArgumentException("Augument Out of Range"));
			}
			entries[index].EndPos = wordLength;
		}
		#endregion
		#region find
		public bool FindIndex(string strWord, out int resultIndex)
		{
			WordItem searchEntry = new WordItem(strWord);
			return BinarySearch(searchEntry, out resultIndex);
		}

		/// <summary>
		/// On a miss the result is the last slot ordered before the word, or 0 if the word sorts
		/// first. Example with words b, d, f, h and search e: middle 2 sends right to 2, middle 1
		/// sends left to 1, then middle 1 again meets left+1&gt;=right and returns 1, the slot of
		/// d.
		/// </summary>
		public bool BinarySearch(WordItem entry, out int resultIndex)
		{
			int middle;
			int left = 0, right = count;
			if (count == 0)
			{
				resultIndex = 0;
				return false;
			}
			while (true)
			{
				middle = (left + right) / 2;
				int comp = entry.CompareWord(entries[middle]);
				if (comp == 0)
				{
					resultIndex = middle;
					return true;
				}
				else if (left + 1 >= right)
				{
					resultIndex = middle;
					return false;
				}
				else if (comp > 0)
				{ 
					left = middle;
				}
				else if (comp < 0)
				{
					right = middle;
				}
			}//while
		}

		public int IndexOfEntry(WordItem entry)
		{
			// Array.BinarySearch returns the match index, or the negative complement of the
			// insertion point when the entry is absent.
			return entries == null ? ~0 : Array.BinarySearch(entries, entry);
		}

		public int IndexOfWord(string strWord)
		{
			WordItem entry = new WordItem(strWord);
			return IndexOfEntry(entry);
		}
		
		public bool ContainsWord(string str)
		{
			if (IndexOfWord(str) < 0 ) return false;
			return true;
		}
		#endregion
	}//class
}//namespace
