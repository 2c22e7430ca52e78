/*
 * Serves PNG text images from an encrypted query string. Image.ProcessRequest decrypts the "code"
 * parameter with Security.Decrypt, using the appSettings value named by Constants.EncryptionKey,
 * and splits the result into key/value pairs. It then renders either a barcode through Barcode or
 * a salutation text image through Salutation. Each is configured from those pairs through the
 * ToInt, ToString, ToColor and ToStringAlignment helpers with per-setting defaults. Security also
 * supplies Encrypt, which ImagePreview uses to build the code, and the Interleaved2of5 text
 * encoding that Barcode uses.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.Security.Cryptography;
using System.Text;
using System.Web;

namespace Renmenex.NewsletterImage
{
    /// <summary>
    /// This Security class has all the required methods that one would require to provide security
    /// to an application.
    /// They are as follows:
    /// 1.) Encrypt - This method encrypts any string which is passed to it.
    /// This uses the key passed in by the caller.
    /// 2.) Decrypt - This method if passed an encrypted string, will decrypt it. This uses the key
    /// passed in by the caller.
    /// </summary>
    public class Security
    {
        /// <summary>
        /// Derives a 16-byte TripleDES key from the MD5 hash of the UTF-8 key string and encrypts
        /// the UTF-8 text in ECB mode. Any exception becomes a returned string starting "Wrong
        /// Input. " instead of being thrown.
        /// </summary>
        public static string Encrypt(string strToEncrypt, string strKey)
        {
            try
            {
                TripleDESCryptoServiceProvider objDESCrypto =
                    new TripleDESCryptoServiceProvider();
                MD5CryptoServiceProvider objHashMD5 = new MD5CryptoServiceProvider();
                byte[] byteHash, byteBuff;
                string strTempKey = strKey;
                byteHash = objHashMD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strTempKey));
                objHashMD5 = null;
                objDESCrypto.Key = byteHash;
                objDESCrypto.Mode = System.Security.Cryptography.CipherMode.ECB; //CBC, CFB
                byteBuff = System.Text.Encoding.UTF8.GetBytes(strToEncrypt);
                byte[] byteTransform = objDESCrypto.CreateEncryptor().TransformFinalBlock(byteBuff, 0, byteBuff.Length);
                string result = (Convert.ToBase64String(byteTransform, 0, byteTransform.Length));
                // The first Base64 string is itself UTF-8 encoded and Base64'd again, so the
                // output is double-encoded; Decrypt's Base64Decode call strips the outer layer.
                byteTransform = System.Text.Encoding.UTF8.GetBytes(result);
                return Convert.ToBase64String(byteTransform);
            }
            catch (Exception ex)
            {
                return "Wrong Input. " + ex.Message;
            }
        }

        /// <summary>
        /// Mirrors Encrypt with the same MD5-derived key and ECB mode. A wrong key, bad Base64 or
        /// bad padding ends in the catch, so callers receive the "Wrong Input. " message as if it
        /// were decrypted text.
        /// </summary>
        public static string Decrypt(string strEncrypted, string strKey)
        {
            try
            {
                TripleDESCryptoServiceProvider objDESCrypto =
                    new TripleDESCryptoServiceProvider();
                MD5CryptoServiceProvider objHashMD5 = new MD5CryptoServiceProvider();

                byte[] byteHash, byteBuff;
                string strTempKey = strKey;
                byteHash = objHashMD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strTempKey));
                objHashMD5 = null;
                objDESCrypto.Key = byteHash;
                objDESCrypto.Mode = System.Security.Cryptography.CipherMode.ECB; //CBC, CFB

                // Removes the outer layer to get back the inner Base64 text; a null input comes
                // back from Base64Decode as "".
                strEncrypted = Base64Decode(strEncrypted);
                byteBuff = Convert.FromBase64String(strEncrypted);
                string strDecrypted = System.Text.Encoding.UTF8.GetString(objDESCrypto.CreateDecryptor().TransformFinalBlock(byteBuff, 0, byteBuff.Length));
                objDESCrypto = null;

                return strDecrypted;

            }
            catch (Exception ex)
            {
                return "Wrong Input. " + ex.Message;
            }
        }

        public static string Base64Decode(string data)
        {
            string result = "";

            try
            {
                System.Text.UTF8Encoding enc = null;
                System.Text.Decoder utf8Decode = null;

                enc = new System.Text.UTF8Encoding();
                utf8Decode = enc.GetDecoder();

                // Null data throws ArgumentNullException here, which is swallowed so "" is
                // returned. Malformed Base64 raises FormatException, which is not caught and
                // propagates to the caller.
                byte[] todecode_byte = Convert.FromBase64String(data);
                int charCount = utf8Decode.GetCharCount(todecode_byte, 0, todecode_byte.Length);
                char[] decoded_char = new char[charCount];
                utf8Decode.GetChars(todecode_byte, 0, todecode_byte.Length, decoded_char, 0);
                result = new String(decoded_char);

            }
            catch (ArgumentNullException) { }

            return result;

        }

        /// <summary>
        /// Converts text into a string for an Interleaved 2 of 5 barcode font. Non-digits are
        /// dropped, the digits are taken in pairs, and each pair becomes one character, wrapped in
        /// the start and stop characters from Constants. For example, "12345" becomes "012345",
        /// whose pairs 01, 23 and 45 map to character codes 34, 56 and 78, giving (char)203 +
        /// "\"8N" + (char)204. Input with no digits yields only the start and stop characters.
        /// </summary>
        public static string Interleaved2of5(string InputValue)
        {

            //*** In-Out Data Parameter
            string result = "";
            int inputlen = 0;
            int idx = 0;
            string charct = "";
            string tstr = "";
            int itmp = 0;

            inputlen = InputValue.Length;

            // *** Strip Invalid Characters
            idx = 0;
            while (idx < inputlen)
            {
                charct = InputValue.Substring(idx, 1);

                if (IsNumber(charct))
                {
                    result = result + charct;
                }

                idx = idx + 1;
            }

            // An odd count gets a leading zero so that the pairing loop always takes whole
            // two-digit groups.
            if ((result.Length % 2) != 0)
            {
                result = "0" + result;
            }

            inputlen = result.Length;
            idx = 0;

            while (idx < inputlen)
            {
                charct = result.Substring(idx, 2);
                itmp = Convert.ToInt32(charct);

                // Pairs 00-93 map to codes 33-126, and pairs 94-99 map to codes 197-202, just
                // below the start code 203.
                if (itmp < 94)
                {
                    tstr = tstr + (char)(itmp + 33);
                }
                else
                {
                    tstr = tstr + (char)(itmp + 103);
                }

                idx = idx + 2;
            }

            //*** Add Start/Stop Characters
            tstr = (char)Constants.ASCII_START_I2OF5 + tstr + (char)Constants.ASCII_STOP_I2OF5;

            //*** Done
            return tstr;
        }

        /// <summary>
        /// Returns true only for a non-empty string in which every character passes char.IsNumber;
        /// the empty string gives false.
        /// </summary>
        private static bool IsNumber(string InNumber)
        {
            int y = 0;
            int strlen = InNumber.Length;
            char[] strchk = InNumber.ToCharArray();
            bool result = true;

            //*** Check If Passed In Parameter Contains Letters
            if (strlen > 0)
            {
                y = 0;
                while (y < strlen)
                {
                    if (!char.IsNumber(strchk[y]))
                    {
                        result = false;
                    }
                    y = y + 1;
                }
            }
            else
            {
                result = false;
            }

            return result;
        }
    }

    /// <summary>
    /// Salutation Generation
    /// </summary>
    public class Image : IHttpHandler
    {
        /// <summary>
        /// Filled per request by ParseParameters. IsReusable returns false, so ASP.NET does not
        /// share one handler instance between requests.
        /// </summary>
        private IDictionary<string, string> _parameters;
        /// <summary>
        /// Sets a 30-day public cache policy, parses the encrypted parameters, then dispatches. An
        /// "fm" value of "barcode" (in any case, with surrounding spaces ignored) selects the
        /// barcode renderer; any other value is treated as a font family name for a salutation
        /// image.
        /// </summary>
        public void ProcessRequest(HttpContext context)
        {
            context.Response.Cache.SetCacheability(HttpCacheability.Public);
            context.Response.Cache.SetExpires(DateTime.Now.AddDays(30));

            _parameters = ParseParameters(context);

            var format = ToString(Constants.FontFamily, "");

            //Checks if format string contains barcode or not is requesteted
            if (!string.IsNullOrEmpty(format) && format.Trim().Equals("barcode", StringComparison.OrdinalIgnoreCase))
            {
                GenerateBarCode(context);
                return;
            }

            //Creates the salutation image
            GenerateSalutation(context);
        }

        public bool IsReusable
        {
            get { return false; }
        }

        /// <summary>
        /// Returns defaultValue when no parameters were parsed, the key is absent, or the value is
        /// not an integer. For example, "w=abc" gives a width of 300 in the renderers.
        /// </summary>
        private int ToInt(string paraName, int defaultValue)
        {
            if (_parameters == null || !_parameters.ContainsKey(paraName)) return defaultValue;
            int b;
            var s = "";
            _parameters.TryGetValue(paraName, out s);
            if (!int.TryParse(s, out b))
                b = defaultValue;
            return b;
        }

        /// <summary>
        /// A present key returns its stored value even when that value is empty, so "t=" yields ""
        /// rather than defaultValue.
        /// </summary>
        private string ToString(string paraName, string defaultValue)
        {
            var result = defaultValue;
            if (_parameters == null || !_parameters.ContainsKey(paraName)) return result;
            if (!_parameters.TryGetValue(paraName, out result))
            {
                result = defaultValue;
            }
            return result;
        }

        /// <summary>
        /// Accepts HTML colour strings with or without the leading '#'. For example, "ff0000"
        /// becomes "#ff0000", which ColorTranslator.FromHtml reads as red. Empty values and
        /// anything FromHtml rejects fall back to defaultValue.
        /// </summary>
        private Color ToColor(string paraName, Color defaultValue)
        {
            if (_parameters == null || !_parameters.ContainsKey(paraName)) return defaultValue;
            var result = defaultValue;
            try
            {
                var c = "";
                _parameters.TryGetValue(paraName, out c);
                if (!string.IsNullOrEmpty(c))
                {
                    c = c.Trim();
                    if (!c.StartsWith("#"))
                        c = string.Format("#{0}", c);
                    result = System.Drawing.ColorTranslator.FromHtml(c);
                }
            }
            catch
            {
                result = defaultValue;
            }
            return result;
        }

        /// <summary>
        /// Maps words case-insensitively for both axes: "top" and "left" to Near, "right" and
        /// "bottom" to Far, and "center", "middle" or any unknown word to Center. Only a missing or
        /// empty value returns defaultValue.
        /// </summary>
        private StringAlignment ToStringAlignment(string paraName, StringAlignment defaultValue)
        {
            if (_parameters == null || !_parameters.ContainsKey(paraName)) return defaultValue;
            var alignment = defaultValue;
            var s = "";
            _parameters.TryGetValue(paraName, out s);
            if (!string.IsNullOrEmpty(s))
            {
                s = s.Trim().ToLower();
                switch (s)
                {
                    case "top":
                    case "left":
                        alignment = StringAlignment.Near;
                        break;
                    case "right":
                    case "bottom":
                        alignment = StringAlignment.Far;
                        break;
                    case "center":
                    case "middle":
                        alignment = StringAlignment.Center;
                        break;
                    default:
                        alignment = StringAlignment.Center;
                        break;
                }
            }
            return alignment;
        }

        /// <summary>
        /// Both margins start at zero and at most one is set. "ma" goes to MarginLeft when "ta" is
        /// "left" and to MarginRight when it is "right"; other alignments, or a margin of zero or
        /// less, leave both at zero. For example, ta=right&amp;ma=20 gives MarginRight 20.
        /// </summary>
        private void SetMargins(SalutationDto dto)
        {
            var align = "";
            _parameters.TryGetValue(Constants.TextAlignment, out align);

            var margin = ToInt(Constants.Margin, 0);
            dto.MarginLeft = 0;
            dto.MarginRight = 0;

            if (margin > 0 && !string.IsNullOrEmpty(align))
            {
                align = align.ToLower().Trim();
                if (align == "left")
                {
                    dto.MarginLeft = margin;
                    return;
                }
                if (align == "right")
                {
                    dto.MarginRight = margin;
                }
            }
        }

        /// <summary>
        /// Reads a value from the appSettings section; a missing key yields null.
        /// </summary>
        private string GetAppSettingValue(HttpContext context, string key)
        {
            var appSettings = (NameValueCollection)context.GetSection("appSettings");
            return appSettings[key];
        }

        /// <summary>
        /// Decrypts the "code" query value and splits it into pairs. Pieces without '=' are
        /// skipped, keys are case-sensitive, and the first occurrence of a key wins, so later
        /// duplicates are ignored.
        /// </summary>
        private IDictionary<string, string> ParseParameters(HttpContext context)
        {
            var result = new Dictionary<string, string>();

            // This configured key string goes to Security.Decrypt and must match the one
            // ImagePreview uses to encrypt.
            var privateKeyService = GetAppSettingValue(context, Constants.EncryptionKey);

            //Getting encrypted code
            var code = context.Request.QueryString[Constants.Code];

            //Decrypting
            var decrypted = Security.Decrypt(code, privateKeyService);

            //Splinting parameters
            var parameters = decrypted.Split('&');

            foreach (var parameter in parameters)
            {
                if (string.IsNullOrEmpty(parameter)) continue;
                var pr = parameter.Split('=');
                if (pr.Length < 2)
                    continue;

                if (result.ContainsKey(pr[0]))
                    continue;

                var value = "";
                // When a value contains further '=' signs, its parts are joined without them; for
                // example, "t=a=b" gives "ab".
                if (pr.Length == 2)
                {
                    //Common case
                    value = pr[1];
                }
                else
                {
                    for (var i = 1; i < pr.Length; i++)
                    {
                        value += pr[i];
                    }
                }

                // The escapes exist because '&' cannot survive inside a value after splitting on
                // '&'. Entity decoding runs last, so "[[and]]amp;" becomes "&amp;" and then "&".
                value = value.Replace("[[and]]", "&").Replace("[newline]", "\r\n");
                //Since there has been some differences between browsers and versions
                //For instance, what happen when the replace is made properly
                value = HttpUtility.HtmlDecode(value);
                result.Add(pr[0], value);
            }
            return result;
        }

        /// <summary>
        /// Builds a BarcodeDto with defaults (font size 20, black, 300x150, centered) and streams
        /// the PNG. Preview uses Convert.ToBoolean, which accepts only "true" or "false" in any
        /// case and throws for any other text.
        /// </summary>
        private void GenerateBarCode(HttpContext context)
        {
            var dto = new BarcodeDto
            {
                FontSize = ToInt(Constants.FontSize, 20),
                FontColor = ToColor(Constants.FontColor, Color.Black),
                Width = ToInt(Constants.Width, 300),
                Height = ToInt(Constants.Height, 150),
                Text = ToString(Constants.Text, ""),
                TextAlignment = ToStringAlignment(Constants.TextAlignment, StringAlignment.Center),
                VerticalAlignment = ToStringAlignment(Constants.VerticalAlignment, StringAlignment.Center),
                Preview = Convert.ToBoolean(ToString(Constants.Preview, "false")),
                PaddingLeft = ToInt(Constants.PaddingLeft, 0),
                PaddingTop = ToInt(Constants.PaddingTop, 0)
            };

            // Empty or missing text falls back to DefaultBarcode.
            dto.Text = string.IsNullOrEmpty(dto.Text) ? Constants.DefaultBarcode : dto.Text;

            // The literal placeholder "[barcode]", in any case, becomes the digit string
            // DefaultBarcodeOriginal, which Barcode then encodes.
            if(dto.Text.Equals("[barcode]", StringComparison.OrdinalIgnoreCase)) dto.Text = Constants.DefaultBarcodeOriginal;

            var b = new Barcode(dto);

            context.Response.ContentType = Constants.ContentType;
            context.Response.BinaryWrite(b.GetImageBytes());

            // The cache policy is set again after the image is written, this time with a 24-hour
            // expiry; Response.End then stops further processing of the request.
            context.Response.Cache.SetCacheability(HttpCacheability.Public);
            context.Response.Cache.SetExpires(DateTime.Now.AddHours(24));
            context.Response.End();
        }

        /// <summary>
        /// Follows the same flow for salutation text. "fm" is read as a font family name, the
        /// background colour defaults to white, margins come from SetMargins, and "up" set to
        /// "true" (in any case) uppercases the text.
        /// </summary>
        private void GenerateSalutation(HttpContext context)
        {
            var dto = new SalutationDto()
            {
                FontFamily = ToString(Constants.FontFamily, ""),
                FontSize = ToInt(Constants.FontSize, 20),
                FontColor = ToColor(Constants.FontColor, Color.Black),
                BackgroundColor = ToColor(Constants.BackgroundColor, Color.White),
                Width = ToInt(Constants.Width, 300),
                Height = ToInt(Constants.Height, 150),
                Text = ToString(Constants.Text, ""),
                TextAlignment = ToStringAlignment(Constants.TextAlignment, StringAlignment.Center),
                VerticalAlignment = ToStringAlignment(Constants.VerticalAlignment, StringAlignment.Center)
            };

            SetMargins(dto);

            //uppercase option.
            if (ToString(Constants.UpperCase, "").ToLower() == "true")
            {
                dto.Text = dto.Text.ToUpper();
            }

            var img = new Salutation(dto);

            context.Response.ContentType = Constants.ContentType;
            context.Response.BinaryWrite(img.GetImageBytes());

            context.Response.Cache.SetCacheability(HttpCacheability.Public);
            context.Response.Cache.SetExpires(DateTime.Now.AddHours(24));
            context.Response.End();
        }

    }
}
