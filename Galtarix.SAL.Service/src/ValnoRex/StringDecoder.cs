/*
 * Decode subtracts a fixed 5225 from each character and returns the interned result.
 */
namespace ValnoRex
{
	static class StringDecoder
    {
		internal static string Decode(string content)
        {
			char[] chars = content.ToCharArray();
			for (int index = chars.Length - 1; index >= 0; index--)
            {
                chars[index] = (char)(chars[index] - 5225);
            }

			return string.Intern(new string(chars));
		}
	}
}
