/*
 * Renders a signed-up contact's course menu: two info texts, the contact's name and email, and up
 * to five links to course sub-pages. On load it loads the contact settings named by the "p" query
 * value and uses the contact's language to load the "course_common_B" texts. It builds each link
 * from the current URL up to "cs.aspx", with a part number 1 to 5 placed before the contact and
 * course identifiers. It then reloads the shared CULabelling with three other text sets to decide
 * whether the absence, course list and forward items stay visible, so the menu texts must be read
 * before those reloads replace the fields.
 */
using System;
using System.Data;
using System.Configuration;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate;
using Renmenex.SessionState;
using Renmenex.Contact;
using Renmenex.MessageHandler;
using Renmenex.Utility;
using Renmenex.Labelling;

namespace Renmenex.PublicForms.UI
{
    public class CourseUserInfo : UserControl
    {
        private Query Query = new Query();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        // Configuration settings
        protected Contact.Contact Contact;

        // Point members ContentUpdate
        protected ContentUpdate.Language CULanguage;
        protected ContentUpdate.Field CULabelling;

        // values
        protected string UserNavigation;
        protected string ContactID;

        protected System.Web.UI.HtmlControls.HtmlGenericControl Info1Label; 
        protected System.Web.UI.HtmlControls.HtmlGenericControl AddressLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl Info2Label;

        protected System.Web.UI.HtmlControls.HtmlAnchor AddressLink;
        protected System.Web.UI.HtmlControls.HtmlGenericControl AbsenceLi;
        protected System.Web.UI.HtmlControls.HtmlAnchor AbsenceLink;
        protected System.Web.UI.HtmlControls.HtmlAnchor CourseLink;
        protected System.Web.UI.HtmlControls.HtmlGenericControl CourseListLi;
        protected System.Web.UI.HtmlControls.HtmlAnchor CourseListLink;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ForwardLi;
        protected System.Web.UI.HtmlControls.HtmlAnchor ForwardLink;


        protected void Page_Load(object sender, System.EventArgs e)
        {
            Contact = new Contact.Contact();
            CULanguage = new ContentUpdate.Language();
            CULabelling = new ContentUpdate.Field();

            // get configuration settings
            Contact.Load(Query.CourseSettingsQuery(Utility.GetQueryString("p", "")));

            // get language code
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID));

            // get texts
            CULabelling.LoadByName("course_common_B");
            Info1Label.InnerHtml = CULabelling.Fields["Info1Label"].Value;
            Info2Label.InnerHtml = CULabelling.Fields["Info2Label"].Value;

            // get current URL
            string CurrentPageURL = Request.Url.ToString();
            // IndexOf returns -1 when the URL lacks "cs.aspx", and Substring(0, -1) then throws
            // ArgumentOutOfRangeException, so this control needs a request URL containing that
            // page name.
            int position = CurrentPageURL.IndexOf("cs.aspx");
            // Keeps everything before the page name, so ".../site/cs.aspx?p=x" becomes
            // ".../site/".
            CurrentPageURL = CurrentPageURL.Substring(0, position);
            // The "[Part]" placeholder stays in the template so each link below can fill in its
            // own number; contact 12 with code ab, course 7 and delivery 3 gives
            // "cs.aspx?p=[Part]-12-ab-7-3".
            CurrentPageURL = CurrentPageURL + "cs.aspx?p=[Part]-" + Contact.ContactID + "-" + Contact.Code + "-" + Query.CourseID + "-" + Query.NLDeliveryID;

            // generate links
            AddressLink.InnerText = CULabelling.Fields["CourseAddress"].Value;
            AddressLink.Title = CULabelling.Fields["CourseAddress"].Value;
            // Part 1 is the address link, and the absence, course settings, list and forward links
            // use parts 2 to 5 in the same way.
            AddressLink.HRef = CurrentPageURL.Replace("[Part]", "1");

            AbsenceLink.InnerText = CULabelling.Fields["CourseAbsence"].Value;
            AbsenceLink.Title = CULabelling.Fields["CourseAbsence"].Value;
            AbsenceLink.HRef = CurrentPageURL.Replace("[Part]", "2");

            CourseLink.InnerText = CULabelling.Fields["CourseSettings"].Value;
            CourseLink.Title = CULabelling.Fields["CourseSettings"].Value;
            CourseLink.HRef = CurrentPageURL.Replace("[Part]", "3");

            CourseListLink.InnerText = CULabelling.Fields["CourseList"].Value;
            CourseListLink.Title = CULabelling.Fields["CourseList"].Value;
            CourseListLink.HRef = CurrentPageURL.Replace("[Part]", "4");

            ForwardLink.InnerText = CULabelling.Fields["CourseForward"].Value;
            ForwardLink.Title = CULabelling.Fields["CourseForward"].Value;
            ForwardLink.HRef = CurrentPageURL.Replace("[Part]", "5");

            // Name and email are HTML-encoded before they are joined with a line break, because
            // InnerHtml renders its markup as given.
            AddressLabel.InnerHtml = HttpUtility.HtmlEncode(Contact.FirstName + " " + Contact.SurName) + "<br />" + HttpUtility.HtmlEncode(Contact.Email);

            // check if link needs to be visible
            CULabelling.LoadByName("course_absence_A");
            // Each text set's "visible" field must be exactly "1" to keep its item, and any other
            // value, including empty, hides it.
            if (CULabelling.Fields["visible"].Value != "1") AbsenceLi.Visible = false;

            CULabelling.LoadByName("course_list_A");
            if (CULabelling.Fields["visible"].Value != "1") CourseListLi.Visible = false;

            CULabelling.LoadByName("course_forward_A");
            // The forward item is also hidden when the delivery identifier is "0", even if its
            // text set marks it visible.
            if (CULabelling.Fields["visible"].Value != "1" || Query.NLDeliveryID == "0") ForwardLi.Visible = false;
        }
    }
}
