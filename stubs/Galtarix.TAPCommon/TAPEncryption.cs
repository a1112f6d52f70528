// Stand-in for the capture product's TAP common library: string encryption with the key the caller gives.
// AES in CBC mode under a SHA-256 hash of the key, a random IV before the cipher text, Base64 out.
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace Galtarix.TAPCommon.TAPEncryption
{
    public class Crypto
    {
        protected virtual int KeyBytes
        {
            get { return 16; }
        }

        public string EncryptString(string strText, string strKey)
        {
            if (string.IsNullOrEmpty(strText))
            {
                return "";
            }
            using (Aes oAes = CreateAes(strKey))
            using (ICryptoTransform oEncryptor = oAes.CreateEncryptor())
            {
                byte[] arrPlain = Encoding.UTF8.GetBytes(strText);
                return Convert.ToBase64String(oAes.IV.Concat(oEncryptor.TransformFinalBlock(arrPlain, 0, arrPlain.Length)).ToArray());
            }
        }

        public string DecryptString(string strText, string strKey)
        {
            if (string.IsNullOrEmpty(strText))
            {
                return "";
            }
            byte[] arrData = Convert.FromBase64String(strText);
            using (Aes oAes = CreateAes(strKey))
            {
                oAes.IV = arrData.Take(16).ToArray();
                using (ICryptoTransform oDecryptor = oAes.CreateDecryptor())
                {
                    return Encoding.UTF8.GetString(oDecryptor.TransformFinalBlock(arrData, 16, arrData.Length - 16));
                }
            }
        }

        private Aes CreateAes(string strKey)
        {
            Aes oAes = Aes.Create();
            using (SHA256 oSha = SHA256.Create())
            {
                oAes.Key = oSha.ComputeHash(Encoding.UTF8.GetBytes(strKey)).Take(KeyBytes).ToArray();
            }
            return oAes;
        }
    }

    /// <summary>
    /// The enhanced encryption: a 256-bit key.
    /// </summary>
    public class CryptoEx : Crypto
    {
        protected override int KeyBytes
        {
            get { return 32; }
        }
    }

    public static class AscentDataCrypto
    {
        /// <summary>
        /// The release setup's custom property that turns the enhanced encryption on ("1").
        /// </summary>
        public const string EnhancedEncryptionPropertyName = "EnhancedEncryption";
    }
}
