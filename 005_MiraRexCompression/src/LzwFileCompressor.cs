/*
 * Compresses one file into another through LzwCompressingStream in 4096-byte chunks and records
 * the resulting byte counts.
 */
using System.IO;

namespace MiraRex.Compression {
	public class LzwFileCompressor : FileCompressionBase {
	
		private const int FileChunkSize = 4096;

		public LzwFileCompressor(){}
		
		public void Compress(string sourceFileName, string destinationFileName){
		
			byte[] buffer = new byte[FileChunkSize];
			int bytesReadNow;

			FileStream source = new FileStream(sourceFileName, FileMode.Open, FileAccess.Read, FileShare.Read);
			
			try {
				FileStream dest = null;
				try {
				
					dest = new FileStream(destinationFileName, FileMode.Create, FileAccess.Write, FileShare.None);
					var cs = new LzwCompressingStream(dest);
					// Disposing cs runs Finish, so the end code and CRC are written before the
					// counts are read and before dest is closed.
					using (cs) {
						while (true) {
							// An empty source still gets the version byte, clear code, end code
							// and CRC.
							bytesReadNow = source.Read (buffer,0, FileChunkSize);
							if (bytesReadNow == 0) 
								break;
							cs.Write (buffer, 0, bytesReadNow);
						}
					}
					SetBytes(cs.CompressedBytes, cs.UncompressedBytes);
				}
				finally {
					if (dest != null){
						dest.Close();
						dest=null;
					}
				}
			}
			finally {
				source.Close();
			}
		}
	}
}
