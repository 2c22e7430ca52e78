/*
 * Shows a disclaimer text in the active language of the contact identified by the ci and co query
 * values. The contact ID comes from CheckContactPermission and the text from the "Text" field of
 * the user_disclaimer_B labelling set. A valid nd delivery ID records one click, and only on a
 * first request, not on postbacks.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    public class NewsletterDisclaimer : System.Web.UI.UserControl
    {
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        protected Renmenex.Contact.Contact Contact;
        protected Language CULanguage;
        protected Field CULabelling;
        protected string ContactID;

        protected HtmlGenericControl DisclaimerLabel;

        protected void Page_Load(object sender, EventArgs e)
        {
            this.Contact = new Renmenex.Contact.Contact();
            CULanguage = new Language();
            CULabelling = new Field();

            ContactID = this.UtilityCheck.CheckContactPermission(this.Utility.GetQueryString("ci", "0"), this.Utility.GetQueryString("co", ""), Permission.read);

            this.Contact.Load(ContactID);
            // The active language must be a numeric code, since Convert.ToInt32 throws otherwise.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(this.Contact.LanguageID));
            CULabelling.LoadByName("user_disclaimer_B");
            DisclaimerLabel.InnerHtml = CULabelling.Fields["Text"].Value;

            // Unlike the other forms, the delivery ID stays local here because no later handler
            // needs it.
            string NDID = this.Utility.GetQueryString("nd", "0");
            if (this.UtilityCheck.CheckNewsletterDeliveryID(NDID))
            {
                CULabelling.LoadByName("user_info");
                if (!this.Page.IsPostBack) this.Utility.SaveDeliveryClick(NDID, "-19", this.Contact.ContactID, "109", CULabelling.Fields["UserDisclaimer"].Value, Utility.IsAdminClick(Request));
            }
        }
    }
}
