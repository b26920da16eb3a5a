/*
 * Code dictionary used by both encoder and decoder. A Hashtable finds a code from a prefix code
 * and a suffix byte, and an array indexed by code gives back the prefix and suffix. Codes are
 * handed out in order, so the count is always the next free code.
 */
using System;
using System.Collections;

namespace MiraRex.Compression {
	
	internal class LzwTable {
	
		private const int maxCodes = 1<<12; //1 Word, 12 Bit
		private const int noPrefixCode = maxCodes;
		private const int clearCode = 1 << (9-1);
		private const int endOfInformationCode = clearCode+1;
	
		private System.Collections.Hashtable lzwTable;
		private LzwTableEntry[] lzwArray;
		
		/// <summary>
		/// Gives key text such as "4096:97" for prefix 4096 and suffix 97.
		/// </summary>
		private String EntryKey (int prefix, byte suffix) {
			return prefix.ToString() + ":" + suffix.ToString();
		}
		
		private class LzwTableEntry {
			internal short prefix;
			internal byte suffix;
			internal short code;
		}
		
		public LzwTable () {
			lzwArray = new LzwTableEntry[maxCodes];
			Reset();
		}

		public void Add (short newPrefix, byte newSuffix) {
			LzwTableEntry newLzwEntry = new LzwTableEntry();
			newLzwEntry.prefix = newPrefix;
			newLzwEntry.suffix = newSuffix;
			newLzwEntry.code = Convert.ToInt16(lzwTable.Count);
			lzwArray[lzwTable.Count] = newLzwEntry;
			lzwTable.Add (EntryKey(newPrefix,newSuffix), newLzwEntry);
		}
		
		public void Reset () {
			lzwTable = new Hashtable (maxCodes); //Initialisieren mit großer ungefähren Elementmenge
			for (short i = 0; i <= 255; i++)
				Add (noPrefixCode, (byte)i);
			// Codes 256 and 257 are reserved for clear and end, so the first learned string gets
			// 258.
			Add (clearCode, 0);
			Add (endOfInformationCode, 0);
		}
		
		public int FirstFreeIndex {
			get {return lzwTable.Count;}
		}

		public bool FirstFreeIndexIsPowerOf2 {
			get {
				var i = lzwTable.Count;
				// i & (i - 1) clears the lowest set bit, so zero remains only for powers of two:
				// 512 & 511 = 0.
				return ((i & (i - 1)) == 0);
			}
		}
		public void GetSuffixByIndex (short code, ref byte suffix) {
			suffix = lzwArray[code].suffix;
		}
		
		public void GetPrefixSuffixByIndex (short code, ref short prefix, ref byte suffix){
			LzwTableEntry anEntry;
			anEntry = lzwArray[code];
			prefix = anEntry.prefix;
			suffix = anEntry.suffix;
		}
		public bool GetCodeByKey (short prefix, byte suffix, ref short code) {
			string aKey = EntryKey (prefix,suffix);
			LzwTableEntry anEntry = (LzwTableEntry)lzwTable[aKey];
			if (anEntry==null) return false;
			code = anEntry.code;
			return true;
		}
	}
}
