/*
 * Computes an HMAC-SHA256 of text under an ASCII secret, after normalizing line endings, and
 * returns it as hex.
 */
using System;
using System.Security.Cryptography;
using System.Text;

using System.Text.RegularExpressions;

namespace ValnoRex
{
  class LicCryptHMACSHA256
  {
    public static string ComputeSignature (string content, string secret)
    {
      HMACSHA256 fx = new HMACSHA256(Encoding.ASCII.GetBytes(secret));
          // Lone \n becomes \r\n, so "a\nb" and "a\r\nb" sign identically.
          string normcontent = Regex.Replace(content, @"(?<!\r)\n", "\r\n");
          byte[] comp_hash = fx.ComputeHash(Encoding.ASCII.GetBytes(normcontent));
      StringBuilder strBuilder = new StringBuilder();
      for (int i = 0; i < comp_hash.Length; i++)
      {
         // Two uppercase hex digits per byte yield 64 characters.
         strBuilder.Append(comp_hash[i].ToString("X2"));
      }
      return strBuilder.ToString();
    }
  }
}
