/*
 * Base type for the LZW streams: a Stream that also reports its compressed and uncompressed byte
 * counts.
 */
using System.IO;
using System.Diagnostics.CodeAnalysis;

namespace MiraRex.Compression {
	[SuppressMessage("Microsoft.Naming","CA1710:IdentifiersShouldHaveCorrectSuffix")]
	public abstract class CompressionStreamBase : System.IO.Stream, ICompressionInfo
	{
		public abstract long CompressedBytes {get;}
		public abstract long UncompressedBytes {get;}
	}
}
