/*
 * Reads the format that LzwCompressingStream writes and hands back the original bytes one at a
 * time. The first ReadByte checks the version byte. After that, ReadCode reads codes LSB-first,
 * they are expanded through LzwTable into decodedBytes, and bytes are served from that buffer
 * until it is empty. The end code is followed by a four-byte CRC that must match the CRC of all
 * decoded bytes, or LzwDataException is thrown.
 */
using System;
using System.IO;
using MiraRex.Utilities;

namespace MiraRex.Compression {
	public class LzwDecompressingStream : CompressionStreamBase {
		
		private const byte inputVersion=1;
		private const int maxCodes = 1<<12; //1 Word, 12 Bit
		private const int maxDataLen = 12;
		private const int noPrefixCode = maxCodes;
		private const int startDataLen = 9;
		private const int clearCode = 1 << (startDataLen-1);
		private const int endOfInformationCode = clearCode+1;
		
		private System.IO.Stream mySource;
		private long bytesReadSoFar;
		private long bytesGeneratedSoFar;
		private byte actByte;
		private int nextBitInActByte;
		private byte actDataLen;
		private byte firstByte;
		private short oldCode;
		private LzwTable lzwTable;
		private CrcGenerator crcGenerator = new CrcGenerator();
		private System.Collections.Stack decodeStack = new System.Collections.Stack();
		/// <summary>
		/// Bytes decoded but not yet returned; one code can yield many bytes.
		/// </summary>
		private System.Collections.Generic.List<byte> decodedBytes = new System.Collections.Generic.List<byte>();
		
		private bool finishedReading;
		
		private void PutByte (byte b) {
			decodedBytes.Add (b);
			bytesGeneratedSoFar ++;
			crcGenerator.Accept (b);
		}

		/// <summary>
		/// Mirrors WriteLZWCode: it gathers actDataLen bits, least significant first, and pulls a
		/// new source byte whenever the bit mask has wrapped back to 1. Running out in the middle
		/// of a code throws EndOfStreamException.
		/// </summary>
		private void ReadCode (ref short code) {
			byte i;
			short j;
			short k;
			
			if (actDataLen > maxDataLen) actDataLen = startDataLen;
			i = 0;
			j = 1;
			k = 0;
			while (i < actDataLen) {
				if (nextBitInActByte == 1) {
					int aByte = mySource.ReadByte();
					if (aByte < 0) throw new EndOfStreamException("Nicht genügend Daten für eine vollständige Dekomprimierung.");
					actByte = Convert.ToByte(aByte);
					bytesReadSoFar ++;
				}
				if ((nextBitInActByte & actByte) != 0) k |= j;
				if (nextBitInActByte == (1 << 7)) {
					nextBitInActByte = 1;
				}else{
					nextBitInActByte <<= 1;
				}
				i ++;
				j <<= 1;
			}
			code = k;
		}
		
		/// <summary>
		/// Follows prefix links from code down to a single-byte root and pushes each suffix, then
		/// outputs them in reverse order. Afterwards firstByte holds the first byte of the string.
		/// </summary>
		private void DecodeLZWCode (short code) {
			do {
				lzwTable.GetPrefixSuffixByIndex (code, ref code, ref firstByte);
				decodeStack.Push (firstByte);
			}
			while (code != noPrefixCode);
			while (decodeStack.Count != 0) PutByte ((byte)decodeStack.Pop());
		}
		
		public LzwDecompressingStream (System.IO.Stream source) {
			if (source == null) throw new ArgumentNullException ("source");
			mySource = source;
			bytesReadSoFar = 0;
			bytesGeneratedSoFar = 0;
			actDataLen = startDataLen;
			actByte = 0;
			nextBitInActByte = 1;
			oldCode = noPrefixCode;
			lzwTable = new LzwTable();
			crcGenerator.Reset();
		}
		public override bool CanRead {
			get {return true;}
		}
		public override bool CanSeek {
			get{return false;}			
		}
		public override bool CanWrite {
			get {return false;}
		}
		public override void Flush() {
			//NOP
		}
		public override long Length {
			get {return (bytesGeneratedSoFar);}
		}
		public override long Position {
			get {return (bytesGeneratedSoFar);}
			set {throw new InvalidOperationException();}
		}
		public override int ReadByte() {
			int result;
			short code = 0;
			int i;
			
			if (finishedReading) return -1;
			finishedReading = true; // stays set where the data turn out corrupt, so that Close does not read on
			if (bytesReadSoFar == 0) {
				code = (short)mySource.ReadByte();
				if (code < 0) throw new EndOfStreamException("Keine Versionsnummer gefunden.");
				if (Convert.ToByte(code) != inputVersion) 
					throw new LzwDataException(string.Format("Versionskennung {0} erwartet, aber nicht gefunden.",inputVersion));
				bytesReadSoFar = 1;
			}
			while (decodedBytes.Count == 0){
				ReadCode (ref code);
				switch (code){
					case clearCode:
						lzwTable.Reset();
						actDataLen = startDataLen;
						oldCode = noPrefixCode;
						break;
					case endOfInformationCode:
						// The CRC is rebuilt from four bytes, low byte first: bytes 0x01, 0x02, 0,
						// 0 give 0x0201.
						long tempCrc = 0;
						long bitValue = 1;
						for (int j = 0; j <= 3; j++) {
							i = mySource.ReadByte();
							if (i < 0) throw new LzwDataException("CRC nicht vorgefunden");
							tempCrc += bitValue * i;
							bytesReadSoFar ++;
							bitValue *= 256;
						}
						if (tempCrc != crcGenerator.Crc) throw new LzwDataException("CRC-Fehler");
						finishedReading=true;
						return -1;
					default:
						// code may equal FirstFreeIndex, because that is the one code the encoder
						// can send before the decoder has built it.
						if (code > lzwTable.FirstFreeIndex) throw new LzwDataException("Ungültiger LZW-Code gefunden.");
						if (oldCode == noPrefixCode) {
							lzwTable.GetSuffixByIndex (code, ref firstByte);
							PutByte (firstByte);
						}else {
							if (lzwTable.FirstFreeIndex >= maxCodes) throw new LzwDataException("Ungültiger LZW-Code gefunden.");
							// In this case the string is oldCode's string plus its own first byte:
							// an old string "ab" gives "aba".
							if (code == lzwTable.FirstFreeIndex) {
								DecodeLZWCode (oldCode);
								PutByte (firstByte);
							}else{
								DecodeLZWCode (code);
							}
							// The decoder adds each entry one code after the encoder did. That is
							// why this width test fires on the same code where the encoder
							// widened.
							lzwTable.Add (oldCode, firstByte);
							if (actDataLen < maxDataLen)
								if (lzwTable.FirstFreeIndexIsPowerOf2)
									actDataLen ++;
						}
						oldCode = code;
						break;
				}
			}
			// Cleared only when a byte is actually returned; the end-code path returns -1 with it
			// still set.
			finishedReading = false;
			result = decodedBytes[0];
			decodedBytes.RemoveAt(0);
			return result;
		}
		public override int Read (byte[] buffer, int offset, int count) {
			int aByte;
			int index = offset;
			int result = 0;
			// Stops short of count at the end of the data, and returns 0 once the end code has
			// been read.
			while (result < count){
				aByte = ReadByte();
				if (aByte < 0) break;
				buffer[index++] = Convert.ToByte(aByte);
				result ++;
			}
			return result;
		}
		public override long Seek (long offset, System.IO.SeekOrigin origin) {
			throw new InvalidOperationException();
		}
		public override void SetLength (long value) {
			throw new InvalidOperationException();
		}
		public override void Write (byte[] buffer, int offset, int count) {
			throw new InvalidOperationException();
		}
		/// <summary>
		/// Drains the remaining codes so the end code and CRC get verified even if the caller
		/// stopped early. Any exception from ReadByte propagates out of Close.
		/// </summary>
		public override void Close(){
			while (!finishedReading) ReadByte();
			base.Close();
		}
		public override long CompressedBytes {
			get {return (bytesReadSoFar);}
		}
		public override long UncompressedBytes {
			get {return (bytesGeneratedSoFar);}
		}
	}
}
