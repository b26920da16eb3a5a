/*
 * Checks that LZW data compressed through files or streams decompresses to the same bytes, and
 * that damaged packed files are rejected. Each test gets a new instance from xUnit, so each has
 * its own temporary folder, made in the constructor and deleted with its contents in Dispose.
 * RoundTripFile writes the input, packs it, unpacks it, and checks that the byte counters on both
 * sides agree.
 */
using System;
using System.IO;
using System.Text;
using Xunit;

namespace MiraRex.Compression.Tests {
	public class LzwTests : IDisposable {
		private readonly string folder = Path.Combine(Path.GetTempPath(), "lzwtests-" + Guid.NewGuid().ToString("N"));

		public LzwTests() { Directory.CreateDirectory(folder); }
		public void Dispose() { Directory.Delete(folder, true); }

		// long enough to fill the 12-bit table more than once
		private static byte[] TextWithRepeats() {
			var sb = new StringBuilder();
			// The fixed seed gives the same text on every run, so the size check in
			// FileWithRepeatsRoundTrips is repeatable.
			var random = new Random(7);
			// Every third entry is the same word, so the input has many repeats, while the others
			// are random numbers from 0 to 999.
			for (int i = 0; i < 20000; i++) sb.Append(i % 3 == 0 ? "Haushaltsstelle " : random.Next(1000).ToString()).Append(';');
			return Encoding.UTF8.GetBytes(sb.ToString());
		}

		private byte[] RoundTripFile(byte[] data) {
			string source = Path.Combine(folder, "source"), packed = Path.Combine(folder, "packed"), unpacked = Path.Combine(folder, "unpacked");
			File.WriteAllBytes(source, data);
			var compressor = new LzwFileCompressor();
			compressor.Compress(source, packed);
			var decompressor = new LzwFileDecompressor();
			decompressor.Decompress(packed, unpacked);
			Assert.Equal(data.Length, compressor.UncompressedBytes);
			Assert.Equal(data.Length, decompressor.UncompressedBytes);
			// The compressed byte count must match on both sides.
			Assert.Equal(decompressor.CompressedBytes, compressor.CompressedBytes);
			return File.ReadAllBytes(unpacked);
		}

		[Fact]
		public void FileWithRepeatsRoundTrips() {
			byte[] data = TextWithRepeats();
			Assert.Equal(data, RoundTripFile(data));
			// For this repetitive text, the packed file must be less than half the input size.
			Assert.True(new FileInfo(Path.Combine(folder, "packed")).Length < data.Length / 2);
		}

		[Fact]
		public void EmptyFileRoundTrips() {
			Assert.Empty(RoundTripFile(new byte[0]));
		}

		[Fact]
		public void StreamRoundTrips() {
			byte[] data = TextWithRepeats();
			var packed = new MemoryStream();
			using (var cs = new LzwCompressingStream(packed)) cs.Write(data, 0, data.Length);
			var unpacked = new MemoryStream();
			// The packed bytes are read only after the compressing stream is disposed, so anything
			// it writes when disposed is included.
			using (var ds = new LzwDecompressingStream(new MemoryStream(packed.ToArray()))) ds.CopyTo(unpacked);
			Assert.Equal(data, unpacked.ToArray());
		}

		[Fact]
		public void CorruptFileRaisesLzwDataException() {
			string source = Path.Combine(folder, "source"), packed = Path.Combine(folder, "packed");
			File.WriteAllBytes(source, TextWithRepeats());
			new LzwFileCompressor().Compress(source, packed);
			byte[] good = File.ReadAllBytes(packed);

			byte[] wrongVersion = (byte[])good.Clone();
			// Writing 2 into the first byte must make decompression throw.
			wrongVersion[0] = 2;
			File.WriteAllBytes(packed, wrongVersion);
			Assert.Throws<LzwDataException>(() => new LzwFileDecompressor().Decompress(packed, source));

			byte[] brokenCrc = (byte[])good.Clone();
			// Flipping every bit of the last byte must also make decompression throw.
			brokenCrc[brokenCrc.Length - 1] ^= 0xFF;
			File.WriteAllBytes(packed, brokenCrc);
			Assert.Throws<LzwDataException>(() => new LzwFileDecompressor().Decompress(packed, source));
		}
	}
}
