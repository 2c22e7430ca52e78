/*
 * Serves a newsletter delivery as a downloadable PDF, chosen by the "nl" query value, and builds
 * that PDF only when no cached copy exists on disk. Page_Load sets the nlDeliveryId and contactId
 * fields from the query string and picks a cache file name. If the file is missing,
 * GetNlDeliveryHtml reads the archived HTML and fills its placeholders. GetObjByDelivery and
 * GetCommonSalutation supply the delivery's language and its default salutation from the database.
 * The HTML is then rendered to PDF and the file is streamed to the client.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using File = System.IO.File;
using Obj = Renmenex.ContentUpdate.Obj;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using Renmenex.Contact;
using System.IO;

namespace Renmenex.PublicForms.UI
{
    public partial class nlpdf : System.Web.UI.Page
    {
        private Utility Utility = new Utility();
        /// <summary>
        /// Set in Page_Load before GetNlDeliveryHtml and GetObjByDelivery run, because both read it
        /// for paths and query parameters.
        /// </summary>
        private int nlDeliveryId = 0;
        /// <summary>
        /// 0 means no verified contact, 1 means the "common" mailing with the default salutation,
        /// and any larger value is a specific contact whose data gets merged.
        /// </summary>
        private int contactId = 0;
        private UtilityCheck UtilityCheck = new UtilityCheck();

        protected void Page_Load(object sender, EventArgs e)
        {
            string deliveryIdText = Utility.GetQueryString("nl", "0");

            try
            {
                // A missing or non-numeric "ci" leaves contactId at 0.
                int.TryParse(Utility.GetQueryString("ci", "0"), out contactId); //Get used contactId
                string auth = UtilityCheck.CheckContactPermission(contactId.ToString(), Utility.GetQueryString("co", ""), false);
                // An empty or "0" answer from the permission check drops the contact, so
                // unverified ids fall back to the anonymous output.
                if (string.IsNullOrEmpty(auth) || auth == "0")
                    contactId = 0;

                // This runs after the permission check, so "co=common" forces contactId to 1
                // whatever the check returned.
                if (Utility.GetQueryString("co", "") == "common") //is Mail for all recipients --> only "*" salutation
                    contactId = 1;

                // A non-numeric, zero or negative "nl" skips all work and writes "Invalid
                // request!".
                if (int.TryParse(deliveryIdText, out nlDeliveryId) && nlDeliveryId > 0)
                {
                    string attachementPath = Renmenex.ContentUpdate.Utility.GetSettingValue("NLAttachementPath");

                    // For example, nl=42 gives 42.pdf, shared by all anonymous requests.
                    string fileName = (nlDeliveryId)+".pdf";
                    string absFileName = attachementPath + "\\" + fileName;
                    

                    if (contactId > 0) //if user id is set switch to user specifig cache file!
                    {
                        // With contactId 7 the name becomes 42_ci7.pdf, so personalised output is
                        // cached per contact; the common mode (contactId 1) also lands here, as
                        // 42_ci1.pdf.
                        absFileName = attachementPath + "\\" + nlDeliveryId + "_ci" + contactId + ".pdf";
                        fileName = nlDeliveryId + "_ci" + contactId + ".pdf";
                    }

                    // An existing file is served as is, so edits to the archived HTML or contact
                    // data do not reach an already cached PDF.
                    if (!File.Exists(absFileName))
                    {
                        string content = GetNlDeliveryHtml();
                        //convert to pdf
                        try
                        {
                            Renmenex.Utility.CUUtility.RenderPdfFromHtml(fileName, attachementPath, content);
                        }
                        catch (Exception ex)
                        {
                            // A rendering failure is only logged; the existence check below then
                            // sends the "failed" message instead.
                            DevLog.Write("nlpdf-2", "FAILLED - generate file to: " + absFileName + " " + ex.Message);
                        }
                    }

                    
                    // The file is checked again because generation may have failed to create it.
                    System.IO.FileInfo pdfFile = new System.IO.FileInfo(absFileName);
                    if (pdfFile.Exists)
                    {
                        Response.Clear();  
                        Response.ClearHeaders();
                        Response.ClearContent();
                        Response.AddHeader("Content-Disposition", "attachment; filename=" + fileName);
                        Response.ContentType = "application/pdf";
                        // Content-Length comes from the file on disk, so the header matches the
                        // bytes that TransmitFile sends.
                        Response.AddHeader("Content-Length", pdfFile.Length.ToString());
                        Response.Flush();
                        Response.TransmitFile(pdfFile.FullName);  
                        Response.End();
                    }
                    else
                    {
                        Response.Write("failed: " + absFileName);
                        Response.End();
                    }
                }
                else
                    Response.Write("Invalid request!");
                
            }
            catch (Exception ex)
            {
                // Errors are logged under the raw "nl" text, which may not be numeric.
                DevLog.Write("nlpdf", deliveryIdText + ": " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the archived delivery HTML with its placeholders filled for the current
        /// contactId mode and the content-update wrapper tags removed.
        /// </summary>
        private string GetNlDeliveryHtml()
        {
            string deliveryPath = Renmenex.PublicForms.UI.Utility.GetDeliveryArchivePath(nlDeliveryId.ToString());

            //get full html from file
            StreamReader sr = new StreamReader(deliveryPath + nlDeliveryId + ".html");
            string result = sr.ReadToEnd();
            sr.Close();

            // The HTML's declared charset is rewritten to UTF-8 before it is passed to the PDF
            // renderer.
            result = result.Replace(@"charset=iso-8859-1", @"charset=UTF-8");

            // The language code of this Obj selects which default salutation is loaded.
            Obj mMail = GetObjByDelivery();
            string mCommonSalutation = GetCommonSalutation(mMail);

            if (contactId == 1)
            {
                //results with no contact and no salutation > parse commone salutation text
                result = result.Replace("[SalutationText]", GetCommonSalutation(mMail));
                result = result.Replace("[Title]", "");
                result = result.Replace("[SurName]", "");
            }
            else if (contactId > 0)//has specific contact
            {
                Renmenex.Contact.Contact mContact = new Renmenex.Contact.Contact();
                mContact.Load(contactId.ToString());

                //first replace other fields of address block
                Address mAdress = new Address();
                // The Address helper fills the contact's address-block fields first, and then
                // [Title] is replaced with the contact's title.
                result = mAdress.ReplaceContact(mContact, result, "", "");
                result = result.Replace("[Title]", mContact.Title);
            }
            else //no specific contact and not valid for all (no valid security)
            {
                result = result.Replace("[Title]", string.Empty);
                result = result.Replace("[SurName]", string.Empty);
                result = result.Replace("[SalutationText]", mCommonSalutation);
            }

            // [Particulars] gets the default salutation in all three modes.
            result = result.Replace("[Particulars]", mCommonSalutation);

            // "<br/>" is replaced first; the second replacement only touches the bare "<br>", so
            // neither rewrites an existing "<br />".
            result = result.Replace(@"<br/>", @"<br />");
            result = result.Replace(@"<br>", @"<br />");

            //remove content update tags
            result = result.Replace(@"<CUInfo>", @"");
            result = result.Replace(@"</CUInfo>", @"");
            result = result.Replace(@"<CUSalutation>", @"");
            result = result.Replace(@"</CUSalutation>", @"");
            result = result.Replace(@"<CUForward>", @"");
            result = result.Replace(@"</CUForward>", @"");
            result = result.Replace(@"<Encoding />",@"");

            return result;
        }

        /// <summary>
        /// When no nl_delivery row matches, the freshly constructed Obj is returned unchanged;
        /// unparsable ids become 0.
        /// </summary>
        private Obj GetObjByDelivery()
        {
            Obj mObj = new Obj();

            List<SqlParameter> parameters = new List<SqlParameter>();
            parameters.Add(new SqlParameter("@deliveryId", nlDeliveryId));

            string query = "SELECT TOP 1 fk_obj_id, fk_language_id FROM nl_delivery WHERE delivery_id = @deliveryId";
            using (SqlDataReader dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, query, parameters.ToArray()))
            {
                if (dr.HasRows)
                {
                    dr.Read();

                    int tmpObjId = 0;
                    int.TryParse(dr["fk_obj_id"].ToString(), out tmpObjId);

                    int tmpLanguageId = 0;
                    int.TryParse(dr["fk_language_id"].ToString(), out tmpLanguageId);

                    mObj = new Obj(tmpObjId);
                    mObj.LanguageCode = tmpLanguageId;
                }
            }

            return mObj;
        }

        /// <summary>
        /// Reads the salutation row with salutation_id 0 for the mail's language; when there is no
        /// row or a null value, Convert.ToString yields an empty string, so the placeholders are
        /// cleared.
        /// </summary>
        private string GetCommonSalutation(Obj mMail)
        {
            List<SqlParameter> parameters = new List<SqlParameter>();
            parameters.Add(new SqlParameter("@lang_id", mMail.LanguageCode));

            string query = "SELECT TOP 1 salutation_text FROM NL_SALUTATION WHERE (fk_language_id = @lang_id) AND (salutation_id = 0)";
            return Convert.ToString(SqlHelper.ExecuteScalar(DB.Connection, CommandType.Text, query, parameters.ToArray()));
        }


    }
}
