/*
 * Prepares the address page for one contact on each load. The request URL is checked first. The
 * contact ID is then resolved from the query string through a read-permission check, and that
 * contact is loaded. The contact's language selects the "user_address_A" labelling set, which
 * fills the title, heading, intro and footer. NewsletterAddress1 and NewsletterUserInfo1 are held
 * as fields but are not used in this class.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.SessionState;
using Renmenex.Contact;
using Renmenex.Contact.UI.Controls;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using Renmenex.PublicForms.UI;

namespace Renmenex.PublicForms.UI
{
    //PublicForms.UI::NewsletterAddressPage()
    public class NewsletterAddressPage : System.Web.UI.Page
    {
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
        protected ContentUpdate.Field CULabelling;
        protected ContentUpdate.Language CULanguage;
        protected Contact.Contact Contact;
        protected string ContactID;
        protected HtmlHead head;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleH1;
        protected HtmlGenericControl IntroH2;
        protected NewsletterAddress NewsletterAddress1;
        protected NewsletterUserInfo NewsletterUserInfo1;
        protected HtmlGenericControl FooterDiv;

        protected void Page_Load(object sender, EventArgs e)
        {
            Contact = new Contact.Contact();
            CULanguage = new ContentUpdate.Language();
            CULabelling = new ContentUpdate.Field();

            UtilityCheck.CheckURL();

            // A missing "ci" becomes "0" and a missing "co" becomes an empty string. The contact
            // loaded next is the ID CheckContactPermission returns, not the raw query value.
            ContactID = UtilityCheck.CheckContactPermission(Utility.GetQueryString("ci", "0"), Utility.GetQueryString("co", ""), Permission.read);
            Contact.Load(ContactID);

            // This must follow Contact.Load, because the loaded contact's LanguageID picks the
            // label language.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID));
            CULabelling.LoadByName("user_address_A");
            Page.Title = CULabelling.Fields["TitleLabel"].Value;
            // InnerHtml inserts label values as markup without encoding. TitleLabel feeds both the
            // browser title and the H1.
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;
        }
    }
}
