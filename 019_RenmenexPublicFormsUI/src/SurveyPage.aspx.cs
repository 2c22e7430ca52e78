/*
 * Prepares the public survey page. It loads the survey object named by "si", runs a URL check and
 * takes the page title from the survey's Subject. It then fills the rendered-by link from labels
 * in the language given by "lang". When the survey requires a contact, a permission check on "ci"
 * and "co" runs unless the request is a preview with a non-zero Identity.ContactId. The class
 * derives from CUSurvey, and Page_Load itself touches only the title, the link and these checks.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using Renmenex.SessionState;
using Renmenex.Labelling;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;

namespace Renmenex.PublicForms.UI
{
	/// <summary>
	///		Public survey page.
	/// </summary>
	public class SurveyPage : CUSurvey
	{
		protected Obj CUObj;
		protected Labelling.Labelling CULabelling;
		protected Language CULanguage;
		protected HtmlHead head;
		protected HtmlForm form1;
		protected HtmlInputHidden SurveyID;
		protected HtmlInputHidden ContainerID;
		protected HtmlInputHidden Ticket;
		protected HtmlInputHidden ContactID;
		protected HtmlInputHidden CurrentControl;
		protected HtmlInputHidden CurrentPosition;
		protected HtmlInputHidden NextStep;
		protected HtmlGenericControl SurveyTitle;
		protected CUPlaceholder SurveyPlaceholder;
		protected HtmlAnchor RenderedURL;

		private Utility PublicUtility = new Utility();
		private UtilityCheck PublicUtilityCheck = new UtilityCheck();		

        protected void Page_Load(object sender, System.EventArgs e)
        {
            this.CULanguage = new Language();
            // A missing "si" gives the default "", which makes Convert.ToInt32 throw a
            // FormatException before any check runs.
            this.CUObj = new Obj(Convert.ToInt32(this.PublicUtility.GetQueryString("si", "")));

            this.PublicUtilityCheck.CheckURL();

            this.Page.Title = this.CUObj.Properties["Subject"].Value;
            this.CULabelling = new Labelling.Labelling(Convert.ToInt32(this.CULanguage.GetActiveLanguage(this.PublicUtility.GetQueryString("lang", ""))));
            this.RenderedURL.HRef = this.CULabelling.getString("RenmenexURLLabel");
            this.RenderedURL.InnerText = this.CULabelling.getString("SurveyRenderedByLabel");

            // Worked cases with ContactRequired "1": with no Preview value the check runs. With
            // Preview set, it runs only when Identity.ContactId is 0. With ContactRequired
            // anything other than "1", it never runs.
            if ((this.CUObj.Properties["ContactRequired"].Value == "1") && (this.PublicUtility.GetQueryString("Preview", "") == "" || Renmenex.ContentUpdate.Identity.ContactId == 0))
            {
                // "ci" defaults to "0" and "co" to an empty string, and read permission is the one
                // checked.
                this.PublicUtilityCheck.CheckContactPermission(this.PublicUtility.GetQueryString("ci", "0"), this.PublicUtility.GetQueryString("co", ""), Permission.read);
            }
        }
	}
}
