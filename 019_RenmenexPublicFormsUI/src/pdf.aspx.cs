/*
 * Builds a PDF download of an archived newsletter for one contact. GetHtml checks the contact from
 * "ci" and "co", validates the delivery id "nd" and logs an open. It reads the archived
 * "<nd>.html" file, trims text before the doctype or html tag and fills contact, delivery,
 * barcode, title and salutation placeholders. It then reuses nl_preview's helpers for individual
 * content and image parameter encryption. CreatePdfFromHtml renders the HTML onto chained A4 pages
 * with ABCpdf, and Page_Load streams the bytes as an attachment named NewsletterDownload.pdf.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.UI;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Microsoft.ApplicationBlocks.Data;
using WebSupergoo.ABCpdf8;
using WebSupergoo.ABCpdf8.Objects;
using System.Data.SqlClient;
using System.Web.Configuration;
using System.Configuration;

namespace Renmenex.PublicForms.UI
{
	public class pdf : System.Web.UI.Page
	{
		protected void Page_Load(object sender, EventArgs e)
		{
			string html = GetHtml();
			Byte[] thePdf = CreatePdfFromHtml(html);

			string filename = "NewsletterDownload.pdf";

			Response.Clear();
			Response.AddHeader("Accept-Header", thePdf.Length.ToString());
			Response.AddHeader("Content-Disposition", "attachment; filename=" + filename);
			Response.ContentType = "application/pdf";
			Response.OutputStream.Write(thePdf, 0, thePdf.Length);
			Response.Flush();
			// Response.End stops further page processing, so nothing is written after the PDF
			// bytes.
			Response.End();
		}
		/// <summary>
		/// AddImageHtml places the first page of rendered HTML and returns its id. While Chainable
		/// reports more content, a new page is added and the chain continued, so long newsletters
		/// spill onto as many A4 pages as they need. Every page is then flattened, GetData returns
		/// the bytes, and the using block disposes the Doc.
		/// </summary>
		private static Byte[] CreatePdfFromHtml(string html)
		{

			using (Doc theDoc = new Doc())
			{

				theDoc.MediaBox.String = "A4";
				theDoc.Rect.String = "A4";
				theDoc.Units = UnitType.Point;
				theDoc.HtmlOptions.DoMarkup = false;
				theDoc.HtmlOptions.AddLinks = false;
				theDoc.HtmlOptions.FontEmbed = true;
				theDoc.HtmlOptions.Engine = EngineType.Gecko;

				int iUrl = theDoc.AddImageHtml(html);
				while (true)
				{
					if (!theDoc.Chainable(iUrl))
						break;
					theDoc.Page = theDoc.AddPage();
					iUrl = theDoc.AddImageToChain(iUrl);
				}

				for (int i = 1; i <= theDoc.PageCount; i++)
				{
					theDoc.PageNumber = i;
					theDoc.Flatten();
				}
				return theDoc.GetData();
			}
		}

		public static string GetHtml()
		{
			string content = "";
			string deliveryID = "";
			string newsletterText = "";
			string contactID = "";
			string filePath = "";
			Address address = new Address();
			Utility utility = new Utility();
			UtilityCheck utilityCheck = new UtilityCheck();
			Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact();

			// The id returned by the permission check is what the contact is loaded with and what
			// later lookups use. The raw "ci" value is not read again.
			contactID = utilityCheck.CheckContactPermission(utility.GetQueryString("ci", "0"), utility.GetQueryString("co", ""));

			contact.Load(contactID);

			deliveryID = utility.GetQueryString("nd", "");
			// A valid delivery id logs an open with user agent text cut to at most 254 characters.
			// Logging errors are ignored, including the one raised by a missing user agent. An
			// invalid id redirects to er.aspx.
			if (utilityCheck.CheckNewsletterDeliveryID(deliveryID))
			{
				try
				{
					string userAgent = HttpContext.Current.Request.UserAgent;
					if (userAgent.Length > 254)
					{
						userAgent = userAgent.Substring(0, 254);
					}
					utility.SaveDeliveryOpen("0", deliveryID, contactID
											 , userAgent);

				}
				catch 
				{
				}

			}
			else
			{
				HttpContext.Current.Response.Redirect("er.aspx");
			}

			filePath = Renmenex.ContentUpdate.Utility.GetSettingValue("NLArchivPath");

			// The archive setting and the delivery id are joined directly. A setting "D:\arch\"
			// with nd 42 gives "D:\arch\42.html", so the setting must end with a separator.
			StreamReader sr = new StreamReader(filePath + deliveryID + ".html");
			content += sr.ReadToEnd();
			sr.Close();

			// Drops leading text when "<!DOCTYPE" is found after position 0. Otherwise the same is
			// tried with "<html".
			int tmpResult = content.IndexOf("<!DOCTYPE", StringComparison.OrdinalIgnoreCase);
			if (tmpResult > 0)
			{
				content = content.Substring(tmpResult);
			}
			else
			{
				tmpResult = content.IndexOf("<html", StringComparison.OrdinalIgnoreCase);
				if (tmpResult > 0)
				{
					content = content.Substring(tmpResult);
				}
			}

			content = address.ReplaceContact(contact, content, "", "");

			content = content.Replace("[DeliveryID]", deliveryID);
			content = content.Replace("[ObjID]", "-40");

			// The barcode procedure is called only when the placeholder appears in the content.
			if (Regex.IsMatch(content, @"\[Barcode\]", RegexOptions.IgnoreCase))
				content = content.Replace("[Barcode]", GetBarcode(deliveryID, contactID));

			content = content.Replace("<br/>", "<br />");
			content = content.Replace("<br>", "<br />");

			// Only the wrapper tags are removed. Their inner content stays in the page.
			content = content.Replace("<CUInfo>", "");
			content = content.Replace("</CUInfo>", "");
			content = content.Replace("<CUSalutation>", "");
			content = content.Replace("</CUSalutation>", "");
			content = content.Replace("<CUForward>", "");
			content = content.Replace("</CUForward>", "");
          
			content = content.Replace("<Encoding />", "");

			#region replace Title Salutation

			try
			{
				List<SqlParameter> param = new List<SqlParameter>(){
					new SqlParameter("@ContactTitle", contact.Title)
				};
	
				// Finds the first title_id whose text equals the contact's title and returns every
				// row with that id, sorted by fk_language_id. Up to four rows fill the DE, FR, IT
				// and EN slots in that sorted order.
				string sql = @"SELECT title_id, title, status, fk_language_id
                            FROM NL_TITLE
                            WHERE (title_id = (SELECT TOP (1) title_id
                                               FROM NL_TITLE AS NL_TITLE_TEMP
                                                WHERE (title = @ContactTitle))) ORDER BY fk_language_id ASC";

				SqlDataReader dr = SqlHelper.ExecuteReader(Renmenex.Contact.DB.Connection, CommandType.Text, sql, param.ToArray());

				int index = 0;
				// Slots default to empty strings, so a missing language blanks its placeholder.
				// Rows beyond the fourth are ignored.
				string[] title = {"", "", "", ""};
				while (dr.Read())
				{
					if(title.Length <= index)
						break;

					if (!dr.IsDBNull(1)) title[index] = dr["title"].ToString();
					index++;
				}
				dr.Close();

				param = new List<SqlParameter>(){													
					new SqlParameter("@ContactSalutation", contact.Salutation)
				};
				// Same scheme as the title lookup, except each row also supplies salutation_text,
				// read by position 5 for the SalutationText slots.
				sql = @"SELECT salutation_id, salutation, fk_language_id, fk_sex_id, status, salutation_text, salutationX
                    FROM NL_SALUTATION
                    WHERE (salutation_id = (SELECT TOP (1) salutation_id
                                            FROM NL_SALUTATION AS NL_SALUTATION_TEMP
                                            WHERE (salutation = @ContactSalutation))) ORDER BY fk_language_id";
				SqlDataReader dr2 = SqlHelper.ExecuteReader(Renmenex.Contact.DB.Connection, CommandType.Text, sql, param.ToArray());

				index = 0;
				string[] salutation = {"", "", "", ""};
				string[] salTxt = {"", "", "", ""};
				while (dr2.Read())
				{
					if(salutation.Length <= index)
						break;

					if (!dr2.IsDBNull(1)) salutation[index] = dr2["salutation"].ToString();
					if (!dr2.IsDBNull(5)) salTxt[index] = dr2["salutation_text"].ToString();

					index++;
				}
				dr2.Close();

				content = content.Replace("[TitleDE]", title[0]);
				content = content.Replace("[TitleFR]", title[1]);
				content = content.Replace("[TitleIT]", title[2]);
				content = content.Replace("[TitleEN]", title[3]);
				content = content.Replace("[SalutationDE]", salutation[0]);
				content = content.Replace("[SalutationFR]", salutation[1]);
				content = content.Replace("[SalutationIT]", salutation[2]);
				content = content.Replace("[SalutationEN]", salutation[3]);
				content = content.Replace("[SalutationTextDE]", salTxt[0]);
				content = content.Replace("[SalutationTextFR]", salTxt[1]);
				content = content.Replace("[SalutationTextIT]", salTxt[2]);
				content = content.Replace("[SalutationTextEN]", salTxt[3]);

				// Particulars are built only for a non-empty surname and a SalutationID of "1" or
				// "2". Salutation text "Dear", title "Dr." and surname "Smith" give "Dear Dr.
				// Smith", and an empty title leaves two spaces. In all other cases the
				// placeholders are blanked.
				if (contact.SurName != "" && (contact.SalutationID == "1" || contact.SalutationID == "2"))
				{
					content = content.Replace("[ParticularsDE]", salTxt[0] + " " + title[0] + " " + contact.SurName);
					content = content.Replace("[ParticularsFR]", salTxt[1] + " " + title[1] + " " + contact.SurName);
					content = content.Replace("[ParticularsIT]", salTxt[2] + " " + title[2] + " " + contact.SurName);
					content = content.Replace("[ParticularsEN]", salTxt[3] + " " + title[3] + " " + contact.SurName);
				}
				else
				{
					content = content.Replace("[ParticularsDE]", "");
					content = content.Replace("[ParticularsFR]", "");
					content = content.Replace("[ParticularsIT]", "");
					content = content.Replace("[ParticularsEN]", "");
				}
			}
			catch (Exception ex)
			{
				// A lookup error appends the exception text to the content, so it appears in the
				// PDF. Placeholders not yet replaced stay in place.
				content = content + "<br><br>" + ex.ToString();
			}

			#endregion

			newsletterText = content;
			// The delivery contact id is looked up with "nd" defaulting to "0" and an empty
			// contact id mapped to "0". Individual content is then filled as HTML, and image
			// parameters are encrypted with the PublicKeyBarcode setting. Without that setting the
			// image links stay as they are.
			int nlDeliveryContactId = Renmenex.PublicForms.UI.nl_preview.Get_Delivery_Contact_ID(utility.GetQueryString("nd", "0"), String.IsNullOrEmpty(contactID) ? "0" : contactID);
            newsletterText = Renmenex.PublicForms.UI.nl_preview.ReplaceIndividualContent(Renmenex.Contact.DB.Connection, newsletterText, nlDeliveryContactId, true);
            newsletterText = Renmenex.PublicForms.UI.nl_preview.EncryptImageParams(newsletterText, ConfigurationManager.AppSettings["PublicKeyBarcode"]);

			return newsletterText;
		}

		/// <summary>
		/// Returns the procedure's scalar as text, or an empty string when it is null. On an
		/// exception it returns the exception text, which then replaces the barcode placeholder in
		/// the PDF.
		/// </summary>
		private static string GetBarcode(string deliveryID, string contactID)
		{
			string result = "";

			try
			{
				SqlParameter[] param = new SqlParameter[2];
				param[0] = new SqlParameter("@deliveryID", deliveryID);
				param[1] = new SqlParameter("@contactID", contactID);

				object data = SqlHelper.ExecuteScalar(Renmenex.Contact.DB.Connection, CommandType.StoredProcedure, "udsp_NLServ_NL_DELIVERY_Get_Barcode_ByDeliveryID", param);
				if (data != null)
					result = data.ToString();

			}
			catch (Exception ex)
			{
				result = result + "<br><br>" + ex.ToString();
			}
			return result;
		}
	}
}
