using System;
using System.Collections.Concurrent;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace ValnoRex
{
    /// <summary>
    /// Password-based authenticated encryption: AES-256 in CBC mode, then HMAC-SHA256 over
    /// everything that comes before the tag. Only the string and password entry points are public.
    /// The overloads that take raw keys are private.
    /// </summary>
    public static class LicenseCrypto
    {
        /// <summary>
        /// 128-bit blocks give a 16-byte IV, 256-bit keys are 32 bytes, and 64-bit salts are 8
        /// bytes each. The message stores none of these sizes, so changing one makes existing
        /// messages undecryptable.
        /// </summary>
        public static readonly Int32 BlockSizeBits = 128;
        public static readonly Int32 KeySizeBits = 256;
        public static readonly Int32 SaltSizeBits = 64;
        /// <summary>
        /// PBKDF2 iteration count. The message doesn't store it, so a change breaks decryption of
        /// data written with the old value.
        /// </summary>
        public static readonly int Iterations = 10000;
        public static readonly int MinPasswordLength = 12;

        /// <summary>
        /// Encrypts a string with a password, assuming the plaintext is utf8 encoded, and returns
        /// the message in a base64 encoding
        /// </summary>
        /// <param name="plaintext">The plaintext.</param>
        /// <param name="key">The password.</param>
        /// <param name="associatedData">The associated data.</param>
        /// <returns>The base64 encoded message.</returns>
        public static string EncryptToBase64(string plaintext, string key, byte[] associatedData = null)
        {
            if (string.IsNullOrEmpty(plaintext))
            {
                throw new ArgumentException(StringDecoder.Decode("ᒼᓎᓌᓛᓎᓝᒉᒶᓎᓜᓜᓊᓐᓎᒉᒻᓎᓚᓞᓒᓛᓎᓍᒊ"), StringDecoder.Decode("ᓜᓎᓌᓛᓎᓝᒶᓎᓜᓜᓊᓐᓎ"));
            }

            // The length of associatedData is not stored. A caller that passes it must pass its
            // byte length to DecryptFromBase64.
            return Convert.ToBase64String(Encrypt(Encoding.UTF8.GetBytes(plaintext), key, associatedData));
        }

        /// <summary>
        /// Decrypts a base-64 encoded message with a password and returns the utf8 decoded
        /// plaintext.
        /// </summary>
        /// <param name="plaintext">The base-64 encoded message.</param>
        /// <param name="key">The password.</param>
        /// <param name="associatedData">The length of the associated data in front of the salts.</param>
        /// <returns>The plaintext, or null if authentication failed.</returns>
        public static string DecryptFromBase64(string plaintext, string key, int associatedData = 0)
        {
            if (string.IsNullOrWhiteSpace(plaintext))
            {
                throw new ArgumentException(StringDecoder.Decode("ᒮᓗᓌᓛᓢᓙᓝᓎᓍᒉᒶᓎᓜᓜᓊᓐᓎᒉᒻᓎᓚᓞᓒᓛᓎᓍᒊ"), StringDecoder.Decode("ᓎᓗᓌᓛᓢᓙᓝᓎᓍᒶᓎᓜᓜᓊᓐᓎ"));
            }

            // Malformed base64 throws FormatException here. A wrong password or an altered message
            // returns null instead.
            byte[] plainBytes = Decrypt(Convert.FromBase64String(plaintext), key, associatedData);

            if (plainBytes != null)
            {
                return Encoding.UTF8.GetString(plainBytes);
            }

            return null;
        }

        /// <summary>
        /// Encrypts the plaintext using AES with HMac authentication, using a 256 bit encryption
        /// key and a 256 bit authentication key.
        /// </summary>
        /// <param name="plaintext">The plaintext. If null or empty, an ArgumentException is thrown.</param>
        /// <param name="cryptKey">
        /// Used for encryption operations, this is a 256-bit long key. If null ||
        /// Length != (256 / 8), an ArgumentException is thrown.
        /// </param>
        /// <param name="authenticationKey">
        /// Use in authentication operations, this is a 256-bit long key. If
        /// null || Length != (256 / 8), an ArgumentException is thrown.
        /// </param>
        /// <param name="associatedData">
        /// Associated data written unencrypted in front of the message and covered by the
        /// authentication tag. If null, no associated data is written
        /// </param>
        /// <returns>Returns a message formatted as follows.
        /// Associated data, IV, cipher text, authentication tag.
        /// </returns>
        private static byte[] Encrypt(byte[] plaintext, byte[] cryptKey, byte[] authenticationKey, byte[] associatedData = null)
        {
            if (cryptKey == null || cryptKey.Length != KeySizeBits / 8)
            {
                throw new ArgumentException(string.Format(StringDecoder.Decode("ᒴᓎᓢᒉᓗᓎᓎᓍᓜᒉᓝᓘᒉᓋᓎᒉᓤᒙᓦᒉᓋᓒᓝᒊ"), KeySizeBits), StringDecoder.Decode("ᓌᓛᓢᓙᓝᒴᓎᓢ"));
            }

            if (authenticationKey == null || authenticationKey.Length != KeySizeBits / 8)
            {
                throw new ArgumentException(string.Format(StringDecoder.Decode("ᒴᓎᓢᒉᓗᓎᓎᓍᓜᒉᓝᓘᒉᓋᓎᒉᓤᒙᓦᒉᓋᓒᓝᒊ"), KeySizeBits), StringDecoder.Decode("ᓊᓞᓝᓑᒴᓎᓢ"));
            }

            if (plaintext == null || plaintext.Length < 1)
            {
                throw new ArgumentException(StringDecoder.Decode("ᒼᓎᓌᓛᓎᓝᒉᒶᓎᓜᓜᓊᓐᓎᒉᒻᓎᓚᓞᓒᓛᓎᓍᒊ"), StringDecoder.Decode("ᓜᓎᓌᓛᓎᓝᒶᓎᓜᓜᓊᓐᓎ"));
            }

            associatedData = associatedData ?? new byte[0];

            var aes = new AesCryptoServiceProvider
            {
                KeySize = KeySizeBits,
                BlockSize = BlockSizeBits,
                Mode = CipherMode.CBC,
                Padding = PaddingMode.PKCS7,
            };

            byte[] cipherText;
            byte[] iv;
            using (var provider = aes)
            {
                provider.GenerateIV();
                iv = provider.IV;

                using (var encryptor = provider.CreateEncryptor(cryptKey, iv))
                {
                    using (var output = new MemoryStream())
                    {
                        using (var stream = new CryptoStream(output, encryptor, CryptoStreamMode.Write))
                        {
                            using (var writer = new BinaryWriter(stream))
                            {
                                // BinaryWriter writes a byte array raw, with no length prefix, so
                                // the ciphertext holds only the padded plaintext.
                                writer.Write(plaintext);
                            }
                        }

                        // Read only after the CryptoStream is disposed, because disposal writes
                        // the final padded block. PKCS7 rounds the length up to the next multiple
                        // of 16: 20 plaintext bytes give 32, and 16 give 32 too.
                        cipherText = output.ToArray();
                    }
                }
            }

            using (var hmac = new HMACSHA256(authenticationKey))
            {
                using (var messageOutput = new MemoryStream())
                {
                    using (var writer = new BinaryWriter(messageOutput))
                    {
                        // Authenticate against hmac( header.IV.CipherText.Padding);
                        // Write header.
                        writer.Write(associatedData);
                        writer.Write(iv);
                        writer.Write(cipherText);
                        // Flush so the hash below sees every byte written so far.
                        writer.Flush();
                        // 32-byte tag, computed before it is appended, so it never covers itself.
                        byte[] tag = hmac.ComputeHash(messageOutput.ToArray());

                        // Write Auth Code
                        writer.Write(tag);
                    }

                    // Example: a 20-byte plaintext with a 16-byte header gives 16 + 16 + 32 + 32 =
                    // 96 bytes.
                    return messageOutput.ToArray();
                }
            }
        }

        /// <summary>
        /// Authenticates and decrypts the specified ciphertext. You must call this with the length
        /// of the associated data in front of the IV.
        /// </summary>
        /// <param name="ciphertext">The ciphertext.</param>
        /// <param name="cryptKey">The secret crypt key.</param>
        /// <param name="authenticationKey">The secret authentication key.</param>
        /// <param name="associatedData">The length of the associated data in front of the IV.</param>
        /// <returns>The plaintext, or null if authentication failed.</returns>
        private static byte[] Decrypt(byte[] ciphertext, byte[] cryptKey, byte[] authenticationKey, Int32 associatedData = 0)
        {
            if (cryptKey == null || cryptKey.Length != KeySizeBits / 8)
            {
                throw new ArgumentException(string.Format(StringDecoder.Decode("ᒬᓛᓢᓙᓝᒴᓎᓢᒉᓗᓎᓎᓍᓜᒉᓝᓘᒉᓋᓎᒉᓤᒙᓦᒉᓋᓒᓝᒊ"), KeySizeBits), StringDecoder.Decode("ᓌᓛᓢᓙᓝᒴᓎᓢ"));
            }

            if (authenticationKey == null || authenticationKey.Length != KeySizeBits / 8)
            {
                throw new ArgumentException(string.Format(StringDecoder.Decode("ᒪᓞᓝᓑᒴᓎᓢᒉᓗᓎᓎᓍᓜᒉᓝᓘᒉᓋᓎᒉᓤᒙᓦᒉᓋᓒᓝᒊ"), KeySizeBits), StringDecoder.Decode("ᓊᓞᓝᓑᒴᓎᓢ"));
            }

            if (ciphertext == null || ciphertext.Length == 0)
            {
                throw new ArgumentException(StringDecoder.Decode("ᒮᓗᓌᓛᓢᓙᓝᓎᓍᒉᒶᓎᓜᓜᓊᓐᓎᒉᒻᓎᓚᓞᓒᓛᓎᓍᒊ"), StringDecoder.Decode("ᓎᓗᓌᓛᓢᓙᓝᓎᓍᒶᓎᓜᓜᓊᓐᓎ"));
            }

            using (var hmac = new HMACSHA256(authenticationKey))
            {
                // Authenticate against hmac(auth || iv*|| ciphertext)
                var expectedTag = new byte[hmac.HashSize / 8];
                // Hashes everything except the trailing 32-byte tag.
                byte[] computedTag = hmac.ComputeHash(ciphertext, 0, ciphertext.Length - expectedTag.Length);

                // If the ciphertext isn't large enough to satisfy the headersize, then headersize is invalid and the message fails.
                var ivLength = BlockSizeBits / 8;

                // Shortest accepted message is the 32-byte tag plus the header plus the 16-byte
                // IV. On the password path with no associated data, that is 32 + 16 + 16 = 64
                // bytes.
                if (ciphertext.Length < expectedTag.Length + associatedData + ivLength)
                {
                    return null;
                }

                // Copy the tag
                Array.Copy(ciphertext, ciphertext.Length - expectedTag.Length, expectedTag, 0, expectedTag.Length);

                // Every byte is compared and the differences are OR-ed together, so the loop time
                // doesn't depend on where the first difference lies.
                int mismatch = 0;
                for (int i = 0; i < expectedTag.Length; i++)
                {
                    mismatch |= expectedTag[i] ^ computedTag[i];
                }

                //// Fail out if the integrity check fails.
                if (mismatch != 0)
                {
                    // Checked before any decryption. A wrong password derives a different
                    // authentication key and ends here, returning null rather than throwing.
                    return null;
                }

                var aes = new AesCryptoServiceProvider
                {
                    KeySize = KeySizeBits,
                    BlockSize = BlockSizeBits,
                    Mode = CipherMode.CBC,
                    Padding = PaddingMode.PKCS7
                };

                using (var provider = aes)
                {
                    byte[] iv = new byte[ivLength];
                    // The IV starts right after the header whose length the caller supplied.
                    Array.Copy(ciphertext, associatedData, iv, 0, iv.Length);

                    using (var decryptor = provider.CreateDecryptor(cryptKey, iv))
                    {
                        using (var output = new MemoryStream())
                        {
                            using (var stream = new CryptoStream(output, decryptor, CryptoStreamMode.Write))
                            {
                                using (var writer = new BinaryWriter(stream))
                                {
                                    // Decrypt what follows the associated data and the IV, leaving out the tag.
                                    writer.Write(ciphertext, associatedData + iv.Length, ciphertext.Length - associatedData - iv.Length - expectedTag.Length);
                                }
                            }

                            // Read after the CryptoStream is disposed, which decrypts the last
                            // block and strips the padding.
                            return output.ToArray();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Encrypts the plaintext using AES with HMac authentication, using 256 bit keys derived
        /// with 64 bit salts from a user provided password.
        /// </summary>
        /// <param name="plainText">The plain text.</param>
        /// <param name="password">
        /// The password. Cannot be null or white space and must be at least 12
        /// characters.
        /// </param>
        /// <param name="associatedData">
        /// Associated data written unencrypted in front of the salts. If null, no associated data is
        /// written
        /// </param>
        /// <returns>
        /// Returns a message formatted as follows.
        /// Associated data, encryption key salt, authentication key salt, IV, cipher text,
        /// authentication tag.
        /// </returns>
        private static byte[] Encrypt(byte[] plainText, string password, byte[] associatedData = null)
        {
            associatedData = associatedData ?? new byte[0];

            if (string.IsNullOrWhiteSpace(password) || password.Length < MinPasswordLength)
            {
                throw new ArgumentException(
                    string.Format(
                        StringDecoder.Decode("ᒶᓞᓜᓝᒉᓑᓊᓟᓎᒉᓊᒉᓙᓊᓜᓜᓠᓘᓛᓍᒉᓘᓏᒉᓊᓝᒉᓕᓎᓊᓜᓝᒉᓤᒙᓦᒉᓌᓑᓊᓛᓊᓌᓝᓎᓛᓜᒊ"),
                        MinPasswordLength), StringDecoder.Decode("ᓙᓊᓜᓜᓠᓘᓛᓍ"));
            }

            if (plainText == null || plainText.Length == 0)
            {
                throw new ArgumentException(StringDecoder.Decode("ᒼᓎᓌᓛᓎᓝᒉᒶᓎᓜᓜᓊᓐᓎᒉᒻᓎᓚᓞᓒᓛᓎᓍᒊ"), StringDecoder.Decode("ᓜᓎᓌᓛᓎᓝᒶᓎᓜᓜᓊᓐᓎ"));
            }

            // Two 8-byte salts follow the associated data, so the header is 16 +
            // associatedData.Length bytes. With no associated data it is 16 bytes.
            var headerLength = SaltSizeBits / 8 * 2 + associatedData.Length;

            // Copy the associated data, and create an offset for read purposes.
            var headerArray = new byte[headerLength];
            Array.Copy(associatedData, headerArray, associatedData.Length);
            var currentOffset = associatedData.Length;
            byte[] cryptKey;
            byte[] authenticationKey;

            // Each Rfc2898DeriveBytes makes its own random 8-byte salt, so the encryption and
            // authentication keys come from different salts.
            using (var crypt = new Rfc2898DeriveBytes(password, SaltSizeBits / 8, Iterations))
            {
                var saltBytes = crypt.Salt;
                cryptKey = crypt.GetBytes(KeySizeBits / 8);

                // Copy salt to the array.
                Array.Copy(saltBytes, 0, headerArray, currentOffset, saltBytes.Length);
                currentOffset += saltBytes.Length;
            }

            using (var crypt = new Rfc2898DeriveBytes(password, SaltSizeBits / 8, Iterations))
            {
                var saltBytes = crypt.Salt;
                authenticationKey = crypt.GetBytes(KeySizeBits / 8);

                // Copy salt to the array. No need to move offset now, it isn't being used.
                Array.Copy(saltBytes, 0, headerArray, currentOffset, saltBytes.Length);
            }

            // The salts go down as associated data, so the tag covers them.
            return Encrypt(plainText, cryptKey, authenticationKey, headerArray);
        }

        /// <summary>
        /// Decrypts the specified ciphertext.
        /// </summary>
        /// <param name="ciphertext">The ciphertext.</param>
        /// <param name="password">
        /// The password to your cryptographic key. This is a password
        /// formatted key. Cannot be null or white space, and must be at least 12 Characters.
        /// </param>
        /// <param name="associatedData">
        /// The length of the associated data that was sent in front of the salts.
        /// </param>
        /// <returns>The plaintext or null on invalid password or message corrupt.</returns>
        private static byte[] Decrypt(byte[] ciphertext, string password, Int32 associatedData = 0)
        {
            // A short or blank password throws here rather than returning null.
            if (string.IsNullOrWhiteSpace(password) || password.Length < MinPasswordLength)
            {
                throw new ArgumentException(
                    string.Format(
                        StringDecoder.Decode("ᒶᓞᓜᓝᒉᓑᓊᓟᓎᒉᓊᒉᓙᓊᓜᓜᓠᓘᓛᓍᒉᓘᓏᒉᓊᓝᒉᓕᓎᓊᓜᓝᒉᓤᒙᓦᒉᓌᓑᓊᓛᓊᓌᓝᓎᓛᓜᒊ"), MinPasswordLength), StringDecoder.Decode("ᓙᓊᓜᓜᓠᓘᓛᓍ"));
            }

            if (ciphertext == null || ciphertext.Length == 0)
            {
                throw new ArgumentException(StringDecoder.Decode("ᒮᓗᓌᓛᓢᓙᓝᓎᓍᒉᒶᓎᓜᓜᓊᓐᓎᒉᒻᓎᓚᓞᓒᓛᓎᓍᒊ"), StringDecoder.Decode("ᓎᓗᓌᓛᓢᓙᓝᓎᓍᒶᓎᓜᓜᓊᓐᓎ"));
            }

            var salt1 = new byte[SaltSizeBits / 8];
            var salt2 = new byte[SaltSizeBits / 8];

            // Read at the offsets Encrypt wrote them. The first salt gives the encryption key and
            // the second the authentication key, and this order must match Encrypt.
            Array.Copy(ciphertext, associatedData, salt1, 0, salt1.Length);
            Array.Copy(ciphertext, associatedData + salt1.Length, salt2, 0, salt2.Length);

            byte[] cryptKey;
            byte[] authKey;

            using (var deriveBytes = new Rfc2898DeriveBytes(password, salt1, Iterations))
            {
                cryptKey = deriveBytes.GetBytes(KeySizeBits / 8);
            }

            using (var deriveBytes = new Rfc2898DeriveBytes(password, salt2, Iterations))
            {
                authKey = deriveBytes.GetBytes(KeySizeBits / 8);
            }

            // The header length passed down is 16 plus the caller's associated data length.
            return Decrypt(ciphertext, cryptKey, authKey, salt1.Length + salt2.Length + associatedData);
        }
    }
}
