/*
 * Loads the contact named by the ci/co query pair after a check for read permission. It then shows
 * the "user_forward_A" labels in that contact's active language. The forwarding form and user info
 * come from the NewsletterForward and NewsletterUserInfo controls declared for the page.
 */
using System;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Page for the PublicForms forward contact feature
    /// </summary>
	public partial class ForwardPage : System.Web.UI.Page
	{
        protected Field CULabelling;
        protected Language CULanguage;
        protected Contact.Contact Contact;
        protected string ContactID;

        Utility Utility = new Utility();
        UtilityCheck UtilityCheck = new UtilityCheck();

		protected void Page_Load(object sender, EventArgs e)
		{
            Contact = new Contact.Contact();
            CULanguage = new Language();
            CULabelling = new Field();

            UtilityCheck.CheckURL();
            // Passes Permission.read explicitly, unlike the double opt-in page, which uses its own
            // DOI check.
            ContactID = UtilityCheck.CheckContactPermission(
                    Utility.GetQueryString("ci", "0"),
                    Utility.GetQueryString("co", ""),
                    Permission.read
                );
            Contact.Load(ContactID);

            // The contact's LanguageID goes through GetActiveLanguage rather than being used
            // directly as the code.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID));
            CULabelling.LoadByName("user_forward_A");

            Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            // The footer label is written into FooterDiv as raw HTML.
            FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;
        }
	}
}
