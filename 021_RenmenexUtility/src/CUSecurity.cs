/*
 * Encrypts and decrypts strings with Rijndael under a password-derived key, and builds encrypted
 * link tokens. __EncryptCUUrl reads HashKey and HashLifeTime through CUSettings. It joins user id,
 * object id, action, current time and current request URL with '@' and passes the result to
 * __Encrypt; __Decrypt is the inverse. Both crypto methods derive key and IV from the password and
 * the shared salt field in the same order, so a string decrypts only with the same password and
 * salt. Failures come back as text in place of a result rather than as exceptions.
 */
using System;
using System.Text;
using System.Web;
using System.IO;
using System.Security.Cryptography;

namespace Renmenex.Utility
{
    /// <summary>
    /// Summary for CUSecurity
    /// </summary>
    public static class CUSecurity
    {

        #region declarations

        /// <summary>
        /// Salt shared by __Encrypt and __Decrypt; changing it makes every string encrypted before
        /// the change fail to decrypt.
        /// </summary>
        private static byte[] _mSalt = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };

        #endregion

        #region public functions

        #region encrypt CU-Link

        /// <summary>
        /// Returns the Base64 token, URL-encoded if asked. It returns one of three plain error
        /// texts when a setting is missing, when HashLifeTime does not parse as an int, or when
        /// _aToDo is null or empty, checked in that order. Needs a current HttpContext because the
        /// request URL is part of the payload.
        /// </summary>
        public static string __EncryptCUUrl(int _aUserId, int _aObjectId, string _aToDo, bool _aUrlEncode) {
            int nTime = 0;
            string sPayload = string.Empty;
            string sOut = string.Empty;

            if (string.IsNullOrEmpty(CUSettings.__GetApplicationValue("HashKey")) ||
                string.IsNullOrEmpty(CUSettings.__GetApplicationValue("HashLifeTime")))
            {
                return "HashKey and/or HashLifeTime is Null or EMPTY";
            }
            else if (!int.TryParse(CUSettings.__GetApplicationValue("HashLifeTime"), out nTime))
            {
                return "HashLifeTime is NOT a number";
            }
            else if (string.IsNullOrEmpty(_aToDo))
            {
                return "ToDo are NULL or EMPTY";
            }
            else
            {
                sPayload = _aUserId.ToString() + "@";

                sPayload = sPayload + _aObjectId.ToString() + "@";

                sPayload = sPayload + _aToDo + "@";

                // DateTime.Now is formatted as-is with the "u" pattern (yyyy-MM-dd HH:mm:ssZ), so
                // the trailing Z does not mean the time was converted to UTC.
                sPayload = sPayload + DateTime.Now.ToString("u") + "@";

                sPayload += HttpContext.Current.Request.Url.ToString();

                // URL-encoding matters when the token goes into a query string, because Base64
                // output can contain +, / and =.
                if (_aUrlEncode)
                    sOut = HttpContext.Current.Server.UrlEncode(__Encrypt(sPayload, CUSettings.__GetApplicationValue("HashKey")));
                else
                    sOut = __Encrypt(sPayload, CUSettings.__GetApplicationValue("HashKey"));

                return sOut;
            }

        }

        public static string __EncryptCUUrl(int _aUserId, int _aObjectId, string _aToDo) {
            return __EncryptCUUrl(_aUserId, _aObjectId, _aToDo, false);
        }

        #endregion

        #region encrpyt/decrypt

        /// <summary>
        /// Reverses __Encrypt by Base64-decoding, decrypting and reading the plain text. Returns
        /// "NULL" for a null argument, and "CATCH", a newline and the exception message when the
        /// key is wrong, the input is not Base64 or the padding check fails.
        /// </summary>
        public static string __Decrypt(string _aContent, string _aKey) {
            if (_aContent == null || _aKey == null) {
                return "NULL";
            }
            else {

                string gsOut = string.Empty;

                try {

                    RijndaelManaged rijndaelCipher = new RijndaelManaged();

                    // Key bytes are taken first and IV bytes second from one derivation stream.
                    // __Encrypt must take them in the same order and sizes (32 and 16 bytes with
                    // the default 256-bit key and 128-bit block) or decryption fails.
                    Rfc2898DeriveBytes secretKey = new Rfc2898DeriveBytes(_aKey, _mSalt);
                    rijndaelCipher.Key = secretKey.GetBytes(rijndaelCipher.KeySize / 8);
                    rijndaelCipher.IV = secretKey.GetBytes(rijndaelCipher.BlockSize / 8);
                    ICryptoTransform transform = rijndaelCipher.CreateDecryptor(rijndaelCipher.Key, rijndaelCipher.IV);

                    byte[] encrypted = Convert.FromBase64String(_aContent);

                    using (MemoryStream memoryStream = new MemoryStream(encrypted)) {
                        using (CryptoStream cryptoStream = new CryptoStream(memoryStream, transform, CryptoStreamMode.Read)) {
                            using (StreamReader streamReader = new StreamReader(cryptoStream)) {
                                gsOut = streamReader.ReadToEnd();
                            }
                        }
                    }

                    rijndaelCipher.Clear();
                }
                catch (Exception _e) {
                    gsOut = "CATCH " + Environment.NewLine + _e.Message;

                }
                return gsOut;
            }

        }

        /// <summary>
        /// Returns the Base64 cipher text of _aContent, which the StreamWriter writes as UTF-8.
        /// Returns "NULL" or "CATCH ..." text on a null argument or an exception.
        /// </summary>
        public static string __Encrypt(string _aContent, string _aKey) {
            if (_aContent == null || _aKey == null) {
                return "NULL";
            }
            else {

                string gsOut = string.Empty;

                try {

                    RijndaelManaged rijndaelCipher = new RijndaelManaged();

                    Rfc2898DeriveBytes secretKey = new Rfc2898DeriveBytes(_aKey, _mSalt);
                    rijndaelCipher.Key = secretKey.GetBytes(rijndaelCipher.KeySize / 8);
                    rijndaelCipher.IV = secretKey.GetBytes(rijndaelCipher.BlockSize / 8);
                    ICryptoTransform transform = rijndaelCipher.CreateEncryptor(rijndaelCipher.Key, rijndaelCipher.IV);

                    using (MemoryStream memoryStream = new MemoryStream()) {
                        using (CryptoStream cryptoStream = new CryptoStream(memoryStream, transform, CryptoStreamMode.Write)) {
                            using (StreamWriter streamWriter = new StreamWriter(cryptoStream)) {
                                streamWriter.Write(_aContent);
                            }
                            // ToArray is read only after the writer is disposed, because closing
                            // it flushes the CryptoStream's final padded block; reading earlier
                            // would lose that last block.
                            gsOut = Convert.ToBase64String(memoryStream.ToArray());
                        }
                    }

                    rijndaelCipher.Clear();

                }
                catch (Exception _e) {
                    gsOut = "CATCH " + Environment.NewLine + _e.Message;
                }

                return gsOut;
            }
        }

        #endregion

        #endregion

    }
}
