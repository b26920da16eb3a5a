/*
 * Packs written bytes into the target stream with variable-width LZW. The constructor writes a
 * version byte and a clear code. Every written byte passes through Accept, which grows the current
 * prefix in LzwTable and emits a code whenever the prefix can't grow. Close runs Finish, which
 * adds the last prefix, the end code and a CRC of the input. Codes start at 9 bits and grow to 12,
 * and a full table forces a clear code and a restart at 9 bits.
 */
using System;
using System.IO;
using MiraRex.Utilities;

namespace MiraRex.Compression {
	
	public class LzwCompressingStream : CompressionStreamBase {

		private const byte outputVersion=1;
		private const int maxCodes = 1<<12; //1 Word, 12 Bit
		private const int noPrefixCode = maxCodes;
		private const int startDataLen = 9;
		private const int clearCode = 1 << (startDataLen-1);
		private const int endOfInformationCode = clearCode+1;
		
		private Stream myCompressedStream;
		private long bytesAcceptedSoFar;
		private long bytesGeneratedSoFar;
		private byte actByte;
		private int nextBitInActByte;
		private int actDataLen;
		private short actPrefix;
		private LzwTable lzwTable;
		private CrcGenerator crcGenerator = new CrcGenerator();

		/// <summary>
		/// Emits the low actDataLen bits of code, least significant first, into actByte, and writes
		/// a byte once its top bit is filled. Example: clear code 256 at 9 bits writes 0x00 after
		/// eight zero bits, then sets bit 0 of the next byte and leaves nextBitInActByte at 2.
		/// </summary>
		private void WriteLZWCode (int code) {
			int i = 0;
			int j = 1;
			
			while (i < actDataLen) {
				if ((j & code) != 0)
					actByte |= (byte)nextBitInActByte;
				if (nextBitInActByte == (1 << 7)) {
					myCompressedStream.WriteByte (actByte);
					bytesGeneratedSoFar ++;
					actByte = 0;
					nextBitInActByte = 1;
				}else{
					nextBitInActByte <<= 1;
				}
				i ++;
				j <<= 1;
			}
		}

		private void Init (Stream compressedStream) {
			myCompressedStream = compressedStream;
			actDataLen = startDataLen;
			actByte = 0;
			nextBitInActByte = 1;
			actPrefix = noPrefixCode;
			lzwTable = new LzwTable();
			crcGenerator.Reset();
			
			myCompressedStream.WriteByte (outputVersion);
			bytesGeneratedSoFar = 1;
			WriteLZWCode (clearCode);
		}

		/// <summary>
		/// If prefix plus b is already known, that code becomes the new prefix. Otherwise the
		/// prefix's code goes out at the current width and b starts a new prefix. The width grows
		/// after that write, when the next free index is 512, 1024 or 2048, so it applies from the
		/// following code on.
		/// </summary>
		private void Accept (byte b){
			short code = 0;
			
			crcGenerator.Accept (b);
			if (lzwTable.GetCodeByKey (actPrefix, b, ref code)) {
				actPrefix = code;
			}else {
				WriteLZWCode (actPrefix);
				if (lzwTable.FirstFreeIndex == maxCodes) {
					WriteLZWCode (clearCode);
					lzwTable.Reset();
					actDataLen = startDataLen;
				}else{
					if (lzwTable.FirstFreeIndexIsPowerOf2) 
						actDataLen ++;
					lzwTable.Add (actPrefix, b);
				}
				actPrefix = b;
			}
			bytesAcceptedSoFar ++;
		}

		private void Finish(){
			if (actPrefix != noPrefixCode)
				WriteLZWCode (actPrefix);
			WriteLZWCode (endOfInformationCode);
			
			// Pads the last partly filled byte with zero bits; the CRC then follows, low byte
			// first.
			if (nextBitInActByte > 1) {
				myCompressedStream.WriteByte (actByte);
				bytesGeneratedSoFar ++;
			}
			
			long tempCrc = (long)crcGenerator.Crc;
			for (int i=0;i<4;i++) {
				myCompressedStream.WriteByte ((byte)(tempCrc % 256));
				bytesGeneratedSoFar ++;
				tempCrc /= 256;
			}
		}

		public LzwCompressingStream (Stream target) {
			if (target == null) throw new ArgumentNullException ("target");
			Init(target);
		}
		public override bool CanRead {
			get{return false;}
		}
		public override bool CanSeek {
			get{return false;}
		}
		public override bool CanWrite {
			get{return true;}
		}
		public override void Flush () {}
		public override long Length {
			get{return (bytesGeneratedSoFar);}
		}
		public override long Position {
			get{
				return (bytesGeneratedSoFar);
			}
			set{
				throw new NotSupportedException();
			}
		}
		public override int Read (byte[] buffer, int offset, int count) {
			throw new NotSupportedException();
		}
		public override long Seek (long offset, System.IO.SeekOrigin origin) {
			throw new NotSupportedException();
		}
		public override void SetLength (long value) {
			throw new NotSupportedException();
		}
		public override void WriteByte (byte value) {
			Accept (value);
		}
		public override void Write (byte[] buffer, int offset, int count) {
			for (int i = offset; i <= offset+count-1; i++)
				Accept (buffer[i]);
		}
		public override void Close(){
			Finish();
			base.Close();
		}
		public override long CompressedBytes {
			get {return (bytesGeneratedSoFar);}
		}
		public override long UncompressedBytes {
			get {return (bytesAcceptedSoFar);}
		}
	}
}
