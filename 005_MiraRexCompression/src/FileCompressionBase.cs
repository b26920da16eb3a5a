/*
 * Keeps the byte counts of the last whole-file run: subclasses store both totals with SetBytes
 * after streaming, and callers read them back.
 */
namespace MiraRex.Compression {
	public abstract class FileCompressionBase : ICompressionInfo {
		private long myCompressedBytes;
		private long myUncompressedBytes;
		
		protected FileCompressionBase(){}
		public long CompressedBytes {
			get {return myCompressedBytes;}
		}
		public long UncompressedBytes {
			get {return myUncompressedBytes;}
		}
		protected void SetBytes (long compressedBytes, long uncompressedBytes){
			myCompressedBytes = compressedBytes;
			myUncompressedBytes = uncompressedBytes;
		}
	}
}
