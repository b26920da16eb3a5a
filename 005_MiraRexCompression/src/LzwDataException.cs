using System;

namespace MiraRex.Compression
{
	/// <summary>Thrown where LZW compressed data is corrupt (wrong version, invalid code, missing or wrong CRC).</summary>
	[Serializable]
	public class LzwDataException : Exception
	{
		public LzwDataException(string message) : base(message)
		{
		}
	}
}
