/*
 * Byte counts on the packed and the unpacked side of compression.
 */
namespace MiraRex.Compression {
	public interface ICompressionInfo {
		long CompressedBytes {get;}
		long UncompressedBytes {get;}
	}
}
