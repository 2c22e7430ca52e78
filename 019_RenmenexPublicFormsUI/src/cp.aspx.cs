/*
 * Builds a forwardable copy of a delivered newsletter and redirects to it. Page_Load picks the
 * labelling set and language from the query string. BuildPage then composes an intro with a
 * subscribe link and hands it, with the archive paths, to Utility.BuildAttachement. It redirects
 * either to the public file or, for an admin call, to nl_preview.aspx.
 */
namespace Renmenex.PublicForms.UI
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    public class ForwardMailPage : System.Web.UI.Page
    {
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Page CUPage;
        protected string NDID;
        protected string CUForwardMail;
        protected System.Web.UI.HtmlControls.HtmlHead head;
        protected System.Web.UI.HtmlControls.HtmlForm Form1;

        private int selectedContactID = -1;
        private Utility Utility = new Utility();

        protected void Page_Load(object sender, EventArgs e)
        {
            CULanguage = new Renmenex.ContentUpdate.Language();
            CULabelling = new Renmenex.ContentUpdate.Field();

            NDID = Utility.GetQueryString("ni", "");
            
            CUForwardMail = "user_forward_mail_B";

            // Only the presence of "c" is tested; whatever its value, the course wording is used.
            if (Request.QueryString["c"] != null)
            {
                CUForwardMail = "course_forward_mail_B";
            }

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Utility.GetQueryString("ln", Renmenex.ContentUpdate.UtilCommon.GetDefaultLanguage().ToString()))); 

            BuildPage();
        }

        private void BuildPage()
        {           

            // Delivery AR Pfad und Name ermitteln
            string strUrl = UI.Utility.GetDeliveryPublicArUrl("http", Request.Url.Host, NDID);
            string strPhysical = UI.Utility.GetDeliveryArPhysical(NDID);

            // beschreibt von was die Nachricht geweiterleitet worden ist
            CULabelling.LoadByName(CUForwardMail);
            string strInfo = CULabelling.Fields["SubscribeIntro"].Value;
            strInfo = strInfo + "<br/><br/><a href=\"" + CULabelling.Fields["SubscribeURL"].Value + "\" class=\"alink\" target=\"_new\">" + CULabelling.Fields["SubscribeLabel"].Value + "</a>";

            string strSalutation = CULabelling.Fields["SalutationLabel"].Value;
            string ArchivePath = "";

            ArchivePath = UI.Utility.GetDeliveryArchivePath(NDID);

            // Removes & % ' " / and . so the label yields a plain file name. For a label
            // "News.Letter" and NDID 42 the result is "NewsLetter_42", and the ".html" added at
            // the redirect is the only dot.
            string strFileName = CULabelling.Fields["AttachementLabel"].Value + "_" + NDID;
            strFileName = strFileName.Replace("&", "");
            strFileName = strFileName.Replace("%", "");
            strFileName = strFileName.Replace("'", "");
            strFileName = strFileName.Replace("\"", "");
            strFileName = strFileName.Replace("/", "");
            strFileName = strFileName.Replace(".", "");

            // Zum Versenden AR Forward erstellen
            Utility.BuildAttachement(strInfo, strSalutation, strFileName, ArchivePath, strPhysical, NDID, "utf-8");

            // isAdminCall also fills selectedContactID, so it must run before the preview URL is
            // formatted.
            if(!isAdminCall())
            { 
            // zum Forwared AR Forward
                Response.Redirect(strUrl + strFileName + ".html");  
            }
            else
            {
                // The preview points at the archive file named by NDID alone, not at the
                // attachment file built above.
                string url = string.Format("nl_preview.aspx?path={0}&ci={1}&nd={2}&ln={3}",
                    UI.Utility.GetDeliveryArchivePath(NDID) + NDID + ".html", selectedContactID, NDID,
                    CULabelling.LanguageCode);
                Response.Redirect(url);
            }
        }

        /// <summary>
        /// Returns true only when both "contact_id" and "admin" are present and contact_id parses
        /// as an integer. As a side effect, TryParse stores the parsed ID in selectedContactID, or
        /// 0 when parsing fails.
        /// </summary>
        private bool isAdminCall()
        {
            if (Request.QueryString["contact_id"] != null && Request.QueryString["admin"] != null)
            {
                return Int32.TryParse(Request.QueryString["contact_id"], out selectedContactID);
            }
            return false;
        }

    }
}
