/*
 * Renders a mailed message as a web page into the public HTMLOutput string. A positive integer
 * "ndc" selects the notification path, where the notification service builds the body and its
 * message tags are stripped. Otherwise the contact is resolved, with fixed ID "1" when co is
 * "common". An open is recorded for the "nd" delivery ID, or the request goes to er.aspx if that
 * ID is rejected. The archived "{nd}.html" file is then read, leading text before the doctype or
 * html tag is cut, and placeholders are filled from the contact, title and salutation tables and a
 * barcode procedure. Finally individual content is substituted and image URL parameters are
 * encrypted.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Collections.Generic;
using System.Web;
using System.Web.Security;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Page for the PublicForms mail copy feature
    /// </summary>
	public partial class NewsletterArchivePage : System.Web.UI.Page
	{
        protected Field CULabelling;
        protected Language CULanguage;
        protected Contact.Labelling LabellingRecord;
        protected Contact.Contact Contact;
        protected string Code;
        protected string NDID;
        protected string ContactID;
        /// <summary>
        /// Holds the archived HTML through every replacement step; the title/salutation block
        /// appends exception text to it on failure.
        /// </summary>
        protected string OutputString;
        /// <summary>
        /// Public result of the page; both branches assign it.
        /// </summary>
        public string HTMLOutput;
        protected string ArchivePath;

        Address Address = new Address();
        Utility Utility = new Utility();

        UtilityCheck UtilityCheck = new UtilityCheck();

		protected void Page_Load(object sender, EventArgs e)
		{
            string ndid = Utility.GetQueryString("ndc", "");
            int notificationDeliveryContactId = 0;
            // TryParse plus the > 0 test sends empty, zero, negative and non-numeric "ndc" values
            // to the older path.
            if (int.TryParse(ndid, out notificationDeliveryContactId) && notificationDeliveryContactId > 0)
            {
                // new notification engine™
                string body = Renmenex.Notification.Service.Utility.BuildEmailBody(notificationDeliveryContactId);
                // Remove email tags
                var replaceMessageBeginTag = Renmenex.Notification.Helper.SettingHelper.GetSetting("EmailMessageBeginTag", "<EmailMessage>");
                // Both tag strings come from settings with the literal defaults shown, and every
                // occurrence is removed from the body.
                var replaceMessageEndTag = Renmenex.Notification.Helper.SettingHelper.GetSetting("EmailMessageEndTag", "</EmailMessage>");
                body = body.Replace(replaceMessageBeginTag, string.Empty);
                body = body.Replace(replaceMessageEndTag, string.Empty);
                HTMLOutput = body;
            } 
            else 
            {
                // old newsletter engine™

                // Golden Code for "All recipient" delivery.
                Contact = new Contact.Contact();
                CULanguage = new Language();
                CULabelling = new Field();

                int ndcontactid;
                int contactcontactid = 0;
                // TryParse leaves 0 when "ci" or "nd" is not a valid integer.
                Int32.TryParse(Utility.GetQueryString("ci", "0"), out contactcontactid);
                Int32.TryParse(Utility.GetQueryString("nd", "0"), out ndcontactid);

                // "common" skips the permission check and uses contact ID "1", which the
                // placeholder step below treats as a generic recipient.
                if (Utility.GetQueryString("co", "") == "common")
                {
                    ContactID = "1";
                }
                else
                {
                    ContactID = UtilityCheck.CheckContactPermission(contactcontactid.ToString(), Utility.GetQueryString("co", ""));
                }
                Contact.Load(ContactID);

                // NDID is the re-serialised integer, so "007" becomes "7" and a non-numeric "nd"
                // becomes "0" before it is used in the file name.
                NDID = ndcontactid.ToString();

                // An open is recorded only for an accepted delivery ID; any exception while
                // recording is swallowed so the page still renders.
                if (UtilityCheck.CheckNewsletterDeliveryID(NDID))
                {
                    try
                    {
                        string userAgent = Request.UserAgent;
                        if (userAgent.Length > 254)
                        {
                            // Cuts the user agent to 254 characters before storing it.
                            userAgent = userAgent.Substring(0, 254);
                        }

                        // The delivery ID and contact ID are passed here with "0" as first
                        // argument; the tracking image fills the first argument instead.
                        Utility.SaveDeliveryOpen("0", NDID, ContactID, userAgent);
                    }
                    catch
                    {
                    }
                }
                else
                {
                    // Response.Redirect with one argument ends the response, so an unaccepted
                    // delivery ID never reaches the file read.
                    Response.Redirect("er.aspx");
                }



                // The file read below is the archive path plus NDID plus ".html"; for example NDID
                // "7" reads "{ArchivePath}7.html".
                ArchivePath = PublicForms.UI.Utility.GetDeliveryArchivePath(NDID);
                Trace.Write(ArchivePath + NDID + ".html");


                StreamReader SR = new StreamReader(ArchivePath + NDID + ".html");
                // OutputString starts null, and += with null yields just the file text.
                OutputString += SR.ReadToEnd();
                SR.Close();

                // Text before a doctype found past the start is cut; for example "xx<!DOCTYPE
                // html>…" gives pos 2 and keeps "<!DOCTYPE html>…". Without a doctype the same is
                // done for "<html".
                int pos = OutputString.IndexOf(@"<!DOCTYPE", StringComparison.OrdinalIgnoreCase);
                if (pos > 0)
                {
                    OutputString = OutputString.Substring(pos);
                }
                else
                {
                    pos = OutputString.IndexOf(@"<html", StringComparison.OrdinalIgnoreCase);
                    if (pos > 0)
                    {
                        OutputString = OutputString.Substring(pos);
                    }
                }


                if (ContactID == "1")
                {
                    // Generic recipient: the salutation text is taken from language "0", title and
                    // surname become empty, and the code, delivery and contact tokens get fixed
                    // values.
                    OutputString = OutputString.Replace("[SalutationText]", GetCommonSalutation("0"));
                    OutputString = OutputString.Replace("[Title]", "");
                    OutputString = OutputString.Replace("[SurName]", "");
                    OutputString = OutputString.Replace("[Code]", "common");
                    OutputString = OutputString.Replace("[DeliveryID]", NDID);
                    OutputString = OutputString.Replace("[ContactID]", "1");
                }
                else
                {
                    // For a real contact, the contact placeholders are filled by
                    // Address.ReplaceContact.
                    OutputString = Address.ReplaceContact(Contact, OutputString, "", "");
                }

                // Applies to both branches: [DeliveryID] is replaced again, [ObjID] gets a fixed
                // "-40", and any [Title] still left gets the contact's title.
                OutputString = OutputString.Replace("[DeliveryID]", NDID);
                OutputString = OutputString.Replace("[ObjID]", "-40");
                OutputString = OutputString.Replace("[Title]", Contact.Title);
                // The barcode stored procedure runs only when the token appears; Replace then
                // substitutes only the exact "[Barcode]" spelling.
                if (Regex.IsMatch(OutputString, @"\[Barcode\]", RegexOptions.IgnoreCase))
                    OutputString = OutputString.Replace("[Barcode]", GetBarcode(NDID, ContactID));

                /*FIX SELF CLOSED TAG */
                OutputString = OutputString.Replace("<br/>", "<br />");
                // "<br/>" is handled first and "<br>" second, so both end as "<br />", and an
                // existing "<br />" is left alone.
                OutputString = OutputString.Replace("<br>", "<br />");


                /* OLD CONTENT FIX BEGIN */

                OutputString = OutputString.Replace("<CUInfo>", "");
                // Only the wrapper tags are removed; the content between them stays.
                OutputString = OutputString.Replace("</CUInfo>", "");
                OutputString = OutputString.Replace("<CUSalutation>", "");
                OutputString = OutputString.Replace("</CUSalutation>", "");
                OutputString = OutputString.Replace("<CUForward>", "");
                OutputString = OutputString.Replace("</CUForward>", "");
                OutputString = OutputString.Replace("<Encoding />", "");

                // Fix titles and salutations
                try
                {
                    List<SqlParameter> param;
                    // The contact's title is passed as a parameter, not concatenated into the SQL.
                    param = new List<SqlParameter>() { new SqlParameter("@ContactTitle", Contact.Title) };

                    // Finds the first title_id whose text equals the contact's title, then returns
                    // every row sharing that id, ordered by fk_language_id.
                    string stQuery = @"SELECT title_id, title, status, fk_language_id
                            FROM NL_TITLE
                            WHERE (title_id = (SELECT TOP (1) title_id
                                               FROM NL_TITLE AS NL_TITLE_TEMP
                                                WHERE (title = @ContactTitle))) ORDER BY fk_language_id ASC";
                    SqlDataReader Dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, stQuery, param.ToArray());
                    int x = 0;
                    // Four slots with "" defaults, filled by row position; slots with no row leave
                    // their placeholder replaced by empty text.
                    string[] Title = { "", "", "", "" };
                    while (Dr.Read())
                    {
                        // Stops after four rows, so extra languages are ignored rather than
                        // overflowing the array.
                        if (!(Title.Length > x))
                        {
                            // the result has more records than supported languages
                            break;
                        }

                        // A NULL title column leaves the slot at "".
                        if (!Dr.IsDBNull(1))
                            Title[x] = Dr["title"].ToString();

                        x++;
                    }
                    Dr.Close();

                    param = new List<SqlParameter>() { new SqlParameter("@ContactSalutation", Contact.Salutation) };
                    // Same lookup for the salutation: column 1 is salutation and column 5 is
                    // salutation_text, both kept in fk_language_id order.
                    stQuery = @"SELECT salutation_id, salutation, fk_language_id, fk_sex_id, status, salutation_text, salutationX
                    FROM NL_SALUTATION
                    WHERE (salutation_id = (SELECT TOP (1) salutation_id
                                            FROM NL_SALUTATION AS NL_SALUTATION_TEMP
                                            WHERE (salutation = @ContactSalutation))) ORDER BY fk_language_id";
                    SqlDataReader Dr2 = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, stQuery, param.ToArray());
                    x = 0;
                    string[] Salutation = { "", "", "", "" };
                    string[] SalutationText = { "", "", "", "" };
                    while (Dr2.Read())
                    {
                        if (!(Salutation.Length > x))
                        {
                            // the result has more records than supported languages
                            break;
                        }

                        if (!Dr2.IsDBNull(1)) Salutation[x] = Dr2["salutation"].ToString();
                        if (!Dr2.IsDBNull(5)) SalutationText[x] = Dr2["salutation_text"].ToString();

                        x++;
                    }
                    Dr2.Close();


                    // Slots 0–3 map by position to the DE, FR, IT and EN placeholders.
                    OutputString = OutputString.Replace("[TitleDE]", Title[0]);
                    OutputString = OutputString.Replace("[TitleFR]", Title[1]);
                    OutputString = OutputString.Replace("[TitleIT]", Title[2]);
                    OutputString = OutputString.Replace("[TitleEN]", Title[3]);
                    OutputString = OutputString.Replace("[SalutationDE]", Salutation[0]);
                    OutputString = OutputString.Replace("[SalutationFR]", Salutation[1]);
                    OutputString = OutputString.Replace("[SalutationIT]", Salutation[2]);
                    OutputString = OutputString.Replace("[SalutationEN]", Salutation[3]);
                    OutputString = OutputString.Replace("[SalutationTextDE]", SalutationText[0]);
                    OutputString = OutputString.Replace("[SalutationTextFR]", SalutationText[1]);
                    OutputString = OutputString.Replace("[SalutationTextIT]", SalutationText[2]);
                    OutputString = OutputString.Replace("[SalutationTextEN]", SalutationText[3]);

                    // Particulars are built only when a surname exists and SalutationID is "1" or
                    // "2". For example, salutation text "X", an empty title and surname "S" give
                    // "X  S" with a double space.
                    if (Contact.SurName != "" && (Contact.SalutationID == "1" || Contact.SalutationID == "2"))
                    {
                        OutputString = OutputString.Replace("[ParticularsDE]", SalutationText[0] + " " + Title[0] + " " + Contact.SurName);
                        OutputString = OutputString.Replace("[ParticularsFR]", SalutationText[1] + " " + Title[1] + " " + Contact.SurName);
                        OutputString = OutputString.Replace("[ParticularsIT]", SalutationText[2] + " " + Title[2] + " " + Contact.SurName);
                        OutputString = OutputString.Replace("[ParticularsEN]", SalutationText[3] + " " + Title[3] + " " + Contact.SurName);
                    }
                    else
                    {
                        // In every other case the particulars placeholders are removed.
                        OutputString = OutputString.Replace("[ParticularsDE]", "");
                        OutputString = OutputString.Replace("[ParticularsFR]", "");
                        OutputString = OutputString.Replace("[ParticularsIT]", "");
                        OutputString = OutputString.Replace("[ParticularsEN]", "");
                    }

                }
                catch (Exception ex)
                {
                    // Any database error appends the exception text to the HTML instead of
                    // stopping the page.
                    OutputString = OutputString + "<br><br>" + ex.ToString();
                }

                /* OLD CONTENT FIX END */


                HTMLOutput = OutputString;

                // The delivery contact is looked up from the parsed "nd" and "ci" integers, which
                // are 0 when parsing failed.
                int publicContactID = nl_preview.Get_Delivery_Contact_ID(ndcontactid.ToString(), contactcontactid.ToString());

                // Individual content is substituted for that delivery contact; the true flag is
                // passed through unchanged.
                HTMLOutput = nl_preview.ReplaceIndividualContent(DB.Connection, HTMLOutput, publicContactID, true);

                // Encrypt image URL
                HTMLOutput = nl_preview.EncryptImageParams(HTMLOutput, ConfigurationManager.AppSettings["PublicKeyBarcode"]);
            }
        }

        /// <summary>
        /// Returns the barcode from the stored procedure for this delivery and contact; it returns
        /// "" when the procedure yields null.
        /// </summary>
        private string GetBarcode(string deliveryID, string contactID)
        {
            string result = "";
            try
            {
                SqlParameter[] param = new SqlParameter[2];
                param[0] = new SqlParameter("@deliveryID", deliveryID);
                param[1] = new SqlParameter("@contactID", contactID);

                object scalar = SqlHelper.ExecuteScalar(DB.Connection, CommandType.StoredProcedure,
                    "udsp_NLServ_NL_DELIVERY_Get_Barcode_ByDeliveryID", param);
                if (scalar != null)
                    result = scalar.ToString();

            }
            catch (Exception ex)
            {
                OutputString = OutputString + "<br><br>" + ex.ToString();
            }
            return result;
        }

        /// <summary>
        /// Reads the salutation_text of the row with salutation_id 0 for the given language; the
        /// page calls it with "0".
        /// </summary>
        private string GetCommonSalutation(string langId)
        {
            List<SqlParameter> param = new List<SqlParameter>();
            param.Add(new SqlParameter("@lang_id", langId));
            string SQL = @"SELECT TOP 1 salutation_text FROM NL_SALUTATION WHERE (fk_language_id = @lang_id) AND (salutation_id = 0)";
            string salutationText = SqlHelper.ExecuteScalar(DB.Connection, CommandType.Text, SQL, param.ToArray()).ToString();
            return salutationText;
        }
	}
}
