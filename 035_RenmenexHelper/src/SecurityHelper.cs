/*
 * Encrypts and decrypts strings with AES and carries the ciphertext as Base64 text. The public
 * methods turn a caller key into exactly 32 ASCII bytes, which selects AES-256. They pair it with
 * a fixed 16-byte IV and hand both to private byte-level routines. Text is encoded as UTF-8 before
 * encryption, so decryption reverses the steps only when the same key string is used.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Renmenex.Helper
{
    /// <summary>
    /// Helper mã hóa và giải mã chuỗi bằng AES
    /// </summary>
    public class SecurityHelper
    {
        /// <summary>
        /// Sixteen ASCII characters give the 16 bytes that AES needs as its block-sized IV. The
        /// same IV serves every call.
        /// </summary>
        private const string Aes_IV = @"9A6ABD92D7A54B01";

        public static string EncryptStringToString_Aes(string plainText, string Key)
        {
            // Characters outside ASCII are encoded as '?', so two keys that differ only in such
            // characters produce the same key bytes.
            byte[] byteKey = Encoding.ASCII.GetBytes(LimitKey(Key));
            byte[] byteIV = Encoding.ASCII.GetBytes(Aes_IV);

            byte[] encrypted = EncryptStringToBytes_Aes(plainText, byteKey, byteIV);
            // Base64 lets the binary ciphertext travel as plain text; DecryptStringFromString_Aes
            // expects exactly this form.
            return Convert.ToBase64String(encrypted);
        }

        public static string DecryptStringFromString_Aes(string cipherText, string Key)
        {
            byte[] byteKey = Encoding.ASCII.GetBytes(LimitKey(Key));
            byte[] byteIV = Encoding.ASCII.GetBytes(Aes_IV);

            // Input that is not valid Base64 throws a FormatException before any decryption takes
            // place.
            return DecryptStringFromBytes_Aes(Convert.FromBase64String(cipherText), byteKey, byteIV);
        }

        private static string DecryptStringFromBytes_Aes(byte[] cipherText, byte[] Key, byte[] IV)
        {
            if (cipherText == null || cipherText.Length <= 0)
                throw new ArgumentNullException("cipherText");
            if (Key == null || Key.Length <= 0)
                throw new ArgumentNullException("Key");
            if (IV == null || IV.Length <= 0)
                throw new ArgumentNullException("Key");
            string original = null;
            using (Aes aesAlg = Aes.Create())
            {
                aesAlg.Key = Key;
                aesAlg.IV = IV;
                ICryptoTransform decryptor = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV);
                using (var msDecrypt = new MemoryStream(cipherText))
                {
                    using (var csDecrypt = new CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read))
                    {
                        using (var srDecrypt = new StreamReader(csDecrypt))
                        {
                            // StreamReader decodes the bytes as UTF-8 by default, which matches
                            // the encoding the encryptor writes.
                            original = srDecrypt.ReadToEnd();
                        }
                    }
                }
            }
            return original;
        }

        private static byte[] EncryptStringToBytes_Aes(string plainText, byte[] Key, byte[] IV)
        {
            if (plainText == null || plainText.Length <= 0)
                throw new ArgumentNullException("plainText");
            if (Key == null || Key.Length <= 0)
                throw new ArgumentNullException("Key");
            if (IV == null || IV.Length <= 0)
                throw new ArgumentNullException("Key");
            byte[] encrypted;
            using (Aes aesAlg = Aes.Create())
            {
                aesAlg.Key = Key;
                aesAlg.IV = IV;
                ICryptoTransform encryptor = aesAlg.CreateEncryptor(aesAlg.Key, aesAlg.IV);
                using (MemoryStream msEncrypt = new MemoryStream())
                {
                    using (CryptoStream csEncrypt = new CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write))
                    {
                        // UTF8Encoding(false) writes no byte-order mark, so the ciphertext covers
                        // only the text itself.
                        using (StreamWriter swEncrypt = new StreamWriter(csEncrypt, new UTF8Encoding(false)))
                        {
                            swEncrypt.Write(plainText);
                        }
                        // This runs after the writer's using block has ended. Disposing the writer
                        // also disposes the CryptoStream, which writes the final padded block, so
                        // ToArray returns the complete ciphertext.
                        encrypted = msEncrypt.ToArray();
                    }
                }
            }
            return encrypted;
        }

        /// <summary>
        /// Forces any key to 32 characters. "abc" becomes "abc" followed by 29 '0' characters, and
        /// a 40-character key keeps only its first 32. A null key throws when its Length is read.
        /// </summary>
        private static string LimitKey(string key)
        {
            if (key.Length == 32)
            {
                return key;
            }
            if (key.Length > 32)
            {
                key = key.Substring(0, 32);
            }
            else if (key.Length < 32)
            {
                key = key.PadRight(32, '0');
            }

            return key;
        }
    }
}
