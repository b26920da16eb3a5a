/*
 * Decompresses one file into another through LzwDecompressingStream in 4096-byte chunks and
 * records the byte counts.
 */
using System.IO;

namespace MiraRex.Compression {
	public class LzwFileDecompressor: FileCompressionBase {
	
		private const int FileChunkSize = 4096;

		public LzwFileDecompressor(){}
		
		public void Decompress (string sourceFileName, string destinationFileName) {
			FileStream source=null;
			byte[] buffer = new byte[FileChunkSize];
			int bytesReadNow;
			
			try {
				source = new FileStream(sourceFileName, FileMode.Open, FileAccess.Read, FileShare.Read);
				using (var cs = new LzwDecompressingStream(source)) {
					using (FileStream dest = new FileStream(destinationFileName, FileMode.Create, FileAccess.Write, FileShare.None)) {
						while (true) {
							// Read returns 0 once the end code and a matching CRC have been read;
							// corrupt or short input throws instead.
							bytesReadNow = cs.Read(buffer, 0, FileChunkSize);
							if (bytesReadNow == 0) 
								break;
							dest.Write(buffer, 0, bytesReadNow);
						}
												
						// The counts are taken before disposal; Close then reads nothing more,
						// because the end has already been reached.
						SetBytes(cs.CompressedBytes, cs.UncompressedBytes);
					}
				}
			}
			finally {
				if (source != null) {
					source.Close();
					source=null;
				}
			}
		}
	}
}
