using System.Text;

namespace ValnoRex
{
	/// <summary>
	/// Checksums of report rows: the CRC-32 (IEEE 802.3) of the text's UTF-8 bytes. Unless case
	/// sensitive, the text is upper-cased (invariant culture) first.
	/// </summary>
	internal static class ChecksumCalculator
	{
		internal static int CalculateFrom(string text, bool caseSensitive)
		{
			uint crc = 0xFFFFFFFF;
			foreach (byte b in Encoding.UTF8.GetBytes(caseSensitive ? text : text.ToUpperInvariant()))
			{
				crc ^= b;
				for (int bit = 0; bit < 8; bit++)
				{
					crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
				}
			}
			return unchecked((int)~crc);
		}
	}
}
