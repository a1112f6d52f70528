namespace ValnoRex
{
	/// <summary>Provides the decoding of the strings kept encoded in the code.</summary>
	internal static class StringDecoder
	{
        /// <summary>
        /// Decodes an encoded string by shifting each character back.
        /// </summary>
        /// <param name="encoded">The encoded string.</param>
        /// <returns>The interned decoded string.</returns>
		internal static string Decode(string encoded)
        {
            // A null argument throws. Encoded text must be produced by adding 5225 to each
            // character.
            char[] chars = encoded.ToCharArray();
            for (int index = chars.Length - 1; index >= 0; index--)
            {
                // The int result is truncated to 16 bits by the char cast.
                chars[index] = (char)(chars[index] - 5225);
            }

            // Interning returns one shared instance per distinct decoded string.
            return string.Intern(new string(chars));
		}
    }
}
