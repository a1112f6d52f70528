/*
 * Recovers each string by subtracting 5225 from every character code, working from the end to the
 * start. The result is interned.
 */
namespace ValnoRex
{
	internal static class StringDecoder
	{
		internal static string Decode(string value)
		{
			char[] array = value.ToCharArray();
			char[] array2 = array;
			int num = array.Length;
			for (;;)
			{
				int num2;
				if (num <= 0)
				{
					break;
				}
				num--;
				num2 = num;
				array[num] = (char)(array2[num2] - 5225);
				array = array2;
				num = num2;
			}
			return string.Intern(new string(array));
		}
	}
}
