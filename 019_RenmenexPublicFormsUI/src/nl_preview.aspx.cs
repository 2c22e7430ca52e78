/*
 * Serves a personalised preview of an archived newsletter file and holds static helpers that the
 * PDF page reuses. Page_Load accepts "path" only when it lies inside the configured archive folder
 * and exists. For the contact in "ci", it resolves the delivery contact row from "nd" and fills
 * individual content, contact placeholders and the delivery id. It also marks .aspx links with
 * admin=1. ReplaceIndividualContent swaps stored placeholders and then calls
 * cleanEmptyIndivContentPart to filter block markers. EncryptImageParams uses ReplaceAND and
 * Encrypt to turn image.ashx query strings into a single code parameter. Several helpers catch all
 * exceptions and fall back to their input, 0 or false.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using Renmenex.Contact;
using File = System.IO.File;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using Renmenex.SessionState;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Microsoft.ApplicationBlocks.Data;
using System.Text.RegularExpressions;
using System.IO;

namespace Renmenex.PublicForms.UI
{
    public class nl_preview : System.Web.UI.Page
    {
		private void Page_Load(object sender, System.EventArgs e)
		{
			string path = (Request.QueryString["path"] != null) ? Request.QueryString["path"] : "";
			// The order of these tests matters: an empty path skips IsArchiveFile, and File.Exists
			// runs only for paths inside the archive folder.
			if (path != "" && IsArchiveFile(path) && File.Exists(path))
			{
				// The reader is closed after both inner branches. Errors in the contact branch are
				// caught, so they do not skip the close.
				StreamReader sr = new StreamReader(path);
				StringBuilder sb = new StringBuilder(sr.ReadToEnd());

				if (Request.QueryString["ci"] != null && Request.QueryString["ci"] != "")
				{
					try
					{
						Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact();
						contact.Load(Request.QueryString["ci"]);

						string currentContactLanguageID = contact.LanguageID;

						// Starts from the default language. A numeric "ln" overrides the contact's
						// LanguageID for this rendering only, and a non-numeric value leaves the
						// contact untouched.
						int currentLanguageID = ContentUpdate.UtilCommon.GetDefaultLanguage();
						if (Request.QueryString["ln"] != null)
						{
							if (Int32.TryParse(Request.QueryString["ln"], out currentLanguageID))
								contact.LanguageID = currentLanguageID.ToString();
						}

						// Returns 0 when no delivery contact row matches or the lookup fails. That
						// 0 is still passed on to ReplaceIndividualContent.
						int nlContactDeliveryID = Get_Delivery_Contact_ID(Request.QueryString["nd"], Request.QueryString["ci"]);

						bool usingHtml = isHtmlMail(path);
                        string tmpFinalText = ReplaceIndividualContent(Renmenex.Contact.DB.Connection, sb.ToString(), nlContactDeliveryID, usingHtml);

						Address address = new Address();
						tmpFinalText = address.ReplaceContact(contact, tmpFinalText, "[url]", "1");
						// Every ".aspx?" gets admin=1 put at the front of its query, so
						// "cs.aspx?x=1" becomes "cs.aspx?admin=1&x=1".
						tmpFinalText = tmpFinalText.Replace(".aspx?", ".aspx?admin=1&");
						tmpFinalText = tmpFinalText.Replace("[DeliveryID]", HttpUtility.HtmlEncode(Request.QueryString["nd"]));

						// Restores the contact's own language on this in-memory object after the
						// replacements, undoing the "ln" override.
						contact.LanguageID = currentContactLanguageID;
                        
						Response.Write(tmpFinalText);
					}
					catch (Exception error)
					{
						// Only the exception message is written in place of the newsletter.
						Response.Write("Internal error: " + error.Message);
					}
				}
				else
				{
					Response.Write("No contact ID");
				}
				sr.Close();
				sr.Dispose();
			}
			else
			{
				Response.Write("File not found: " + HttpUtility.HtmlEncode(path));
			}
		}

        /// <summary>
        /// Replaces each stored placeholder for this delivery contact with its HTML or plain-text
        /// variant. It then removes leftover [IndividualContent:n] tags and filters the block
        /// markers. On any exception it returns str as far as it was processed.
        /// </summary>
        public static string ReplaceIndividualContent(string conn,string str, int contactDeliveryID, bool isHtml)
        {
            try
            {
                SqlDataReader dr;
                string sql = "udsp_Get_Contact_IndividualContent";
                SqlParameter para = new SqlParameter("@delivery_contact_id", contactDeliveryID);
                dr = SqlHelper.ExecuteReader(conn, CommandType.StoredProcedure, sql, para);

                if (dr.HasRows)
                {
                    string placeholder = "";
                    string plainText = "";
                    string htmlText = "";
                    string replacedText = "";

                    while (dr.Read())
                    {
                        // Columns 0 to 2 are checked for NULL by position, so the procedure's
                        // column order must stay PlaceHolder, PlainText, HTMLText. Blank
                        // placeholders are skipped.
                        placeholder = dr.IsDBNull(0) ? "" : dr["PlaceHolder"].ToString().TrimEnd().TrimStart();
                        plainText = dr.IsDBNull(1) ? "" : dr["PlainText"].ToString().TrimEnd().TrimStart();
                        // Only the plain-text variant goes through EditorReplaceUmlaut. HTML text
                        // is used as stored.
                        plainText = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(plainText, true);
                        htmlText = dr.IsDBNull(2) ? "" : dr["HTMLText"].ToString().TrimEnd().TrimStart();
                        if (placeholder != "")
                        {
                            replacedText = isHtml ? htmlText : plainText;
                            str = str.Replace(placeholder, replacedText);
                        }
                    }
                }
                dr.Close();
                
                // Removes any placeholder not matched above, for example "[IndividualContent:17]",
                // so it does not appear in the output.
                Regex rx = new Regex(@"\[IndividualContent:[0-9]+\]");
                str = rx.Replace(str, "");

                str = Renmenex.PublicForms.UI.nl_preview.cleanEmptyIndivContentPart(conn, contactDeliveryID, str);
            }
            catch(Exception)
            {
            }
            return str;
        }

		/// <summary>
		/// No matching row gives a null scalar, which Convert.ToInt32 turns into 0. Any error also
		/// leaves the result at 0.
		/// </summary>
		public static int Get_Delivery_Contact_ID(string delivery_id, string contact_id)
		{
			int result = 0;
			try
			{
				string sql = "select delivery_contact_id from NL_DELIVERY_CONTACT where fk_contact_id = @contact_id and fk_delivery_id = @delivery_id";

				SqlParameter para1 = new SqlParameter("@contact_id", contact_id);
				SqlParameter para2 = new SqlParameter("@delivery_id", delivery_id);

				result = Convert.ToInt32(SqlHelper.ExecuteScalar(Renmenex.Contact.DB.Connection, System.Data.CommandType.Text, sql, para1, para2));
			}
			catch
			{
			}

			return result;
		}

		/// <summary>
		/// Compares full directory names. Appending "x" makes GetDirectoryName return the archive
		/// folder itself whether or not the setting ends in a separator. With a setting of
		/// D:\arch\, both D:\arch\a.html and D:\arch\sub\a.html pass. D:\archive\a.html fails,
		/// because the prefix test needs a separator right after the base folder.
		/// </summary>
		private static bool IsArchiveFile(string path)
		{
			try
			{
				string archivePath = Renmenex.ContentUpdate.Utility.GetSettingValue("NLArchivPath") ?? "";
				string baseDir = Path.GetDirectoryName(Path.GetFullPath(archivePath + "x")).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
				string fileDir = Path.GetDirectoryName(Path.GetFullPath(path)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
				return fileDir.Equals(baseDir, StringComparison.OrdinalIgnoreCase)
					|| fileDir.StartsWith(baseDir + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase);
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// A path ending in lowercase ".txt" is treated as plain text. Paths ending in "a.TXT",
		/// ".html" or any other extension are treated as HTML.
		/// </summary>
		public static bool isHtmlMail(string path)
		{
			if (path.LastIndexOf(".txt") == path.Length - 4)//weather is it a .txt
			{
				return false;
			}
			else return true;
		}


        /// <summary>
        /// First removes the start and end markers for every CUList_id that the filtering procedure
        /// returns, which keeps those blocks' content. It then deletes every remaining marked block
        /// along with its content. For example, if id 5 is returned,
        /// "[Start:IndividualContent_5]Hi[End:IndividualContent_5]" becomes "Hi". The same block
        /// with id 6, not returned, disappears entirely.
        /// </summary>
        private static string cleanEmptyIndivContentPart(string conn, int contactDeliveryID, string input) 
        { 
            string content = input;
            try
            {
                string sql = "udsp_NL_Individual_Content_Filtering";
                SqlParameter para = new SqlParameter("@delivery_contact_id", contactDeliveryID);
                string pattern = @"\[(Start|End):IndividualContent_{0}\]";


                System.Data.DataSet ds = SqlHelper.ExecuteDataset(conn, System.Data.CommandType.StoredProcedure, sql, para);
                if (ds.Tables.Count > 0)
                {

                    foreach (DataRow row in ds.Tables[0].Rows)
                    {
                        if (row["CUList_id"].ToString().Trim() != "")
                        {
                            Regex rx = new Regex(string.Format(pattern, row["CUList_id"].ToString().Trim()), RegexOptions.IgnoreCase);
                            content = rx.Replace(content, "");
                        }
                    }
                }

                string patternStart = @"\[Start:IndividualContent_[0-9]{0,10}\]";
                string patternEnd = @"\[End:IndividualContent_[0-9]{0,10}\]";
                Regex rxStart = new Regex(patternStart, RegexOptions.IgnoreCase);
                // Turns the remaining start and end markers into "<<start>" and "</end>>" so that
                // one pattern below can match each pair.
                content = rxStart.Replace(content, "<<start>");
                rxStart = new Regex(patternEnd, RegexOptions.IgnoreCase);
                content = rxStart.Replace(content, "</end>>");
                // Spaces in the pattern are ignored because of IgnorePatternWhitespace. The
                // lookahead stops each match at the first "</end>>", and the optional \s lets a
                // match continue across line breaks.
                string patternBundle = "<<start>((?! </end>> ).\\s?)*</end>>";
                RegexOptions optionsForBundle = ((RegexOptions.IgnoreCase | RegexOptions.Multiline)
                            | RegexOptions.IgnorePatternWhitespace);
                Regex rxBundle = new Regex(patternBundle, optionsForBundle);
                content = rxBundle.Replace(content, "");
            }
            catch(Exception)
            {

            }
            return content;
        }
    

		/// <summary>
		/// Replaces each image.ashx query string, taken up to the next double quote, with "code="
		/// plus its encrypted form. An empty or null key returns the HTML unchanged. String.Replace
		/// changes every identical occurrence of that query text anywhere in the HTML at once.
		/// </summary>
		public static string EncryptImageParams(string html, string strKey)
		{
			if (string.IsNullOrEmpty(strKey))
				return html;

			string strResult = html;
			Regex regex = new Regex("image\\.ashx\\?([^\"]+)\"", RegexOptions.IgnoreCase);
			if (regex.IsMatch(strResult))
			{
				foreach (Match m in regex.Matches(strResult))
				{
					strResult = strResult.Replace(m.Groups[1].Value, "code=" + Encrypt(ReplaceAND(m.Groups[1].Value), strKey));
				}
			}

			return strResult;
		}

		/// <summary>
		/// Turns ampersands inside [[...]] values into "[[and]]" and drops the brackets. For
		/// example, "a=1&amp;b=[[x&amp;y]]" becomes "a=1&amp;b=x[[and]]y", so only separators
		/// outside the brackets remain as "&amp;". A literal "[[and]]" in the input is parked as
		/// "[1[AND]1]" first, so the bracket handling does not split it, and is restored at the
		/// end.
		/// </summary>
		public static string ReplaceAND(string str)
		{

			Regex regex = new Regex("\\#\\#([^#]+)\\#\\#", RegexOptions.IgnoreCase);
			string strResult = str.Replace("[[and]]", "[1[AND]1]").Replace("[[", "##").Replace("]]", "##");

			if (regex.IsMatch(strResult))
			{

				foreach (Match m in regex.Matches(strResult))
				{
					strResult = strResult.Replace(m.Groups[0].Value, m.Groups[0].Value.Replace("&", "[[and]]").Replace("##", ""));
				}
			}
			return strResult.Replace("[1[AND]1]", "[[and]]");
		}

		/// <summary>
		/// Builds a 16-byte Triple DES key from the MD5 hash of the UTF-8 key string. It encrypts
		/// the UTF-8 text in ECB mode with the default padding, Base64-encodes the cipher bytes,
		/// then Base64-encodes that text again. On an exception it returns "Wrong Input. " plus the
		/// message, which EncryptImageParams would insert as the code value.
		/// </summary>
		public static string Encrypt(string strToEncrypt, string strKey)
		{
			try
			{
				System.Security.Cryptography.TripleDESCryptoServiceProvider objDESCrypto = new System.Security.Cryptography.TripleDESCryptoServiceProvider();
				System.Security.Cryptography.MD5CryptoServiceProvider objHashMD5 = new System.Security.Cryptography.MD5CryptoServiceProvider();
				byte[] byteHash, byteBuff;
				string strTempKey = strKey;

				byteHash = objHashMD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strTempKey));
				objHashMD5 = null;
				objDESCrypto.Key = byteHash;
				objDESCrypto.Mode = System.Security.Cryptography.CipherMode.ECB;

				byteBuff = System.Text.Encoding.UTF8.GetBytes(strToEncrypt);
				byte[] byteResult = objDESCrypto.CreateEncryptor().TransformFinalBlock(byteBuff, 0, byteBuff.Length);
				string b64String = Convert.ToBase64String(byteResult, 0, byteResult.Length);
				byte[] ebyte = System.Text.Encoding.UTF8.GetBytes(b64String);
				return Convert.ToBase64String(ebyte);
			}
			catch (Exception ex)
			{
				return "Wrong Input. " + ex.Message;
			}
		}
    }
}
