/*
 * Shows the registration page labels after CheckURL. The language comes from "ln" through
 * GetActiveLanguage, and the labelling set is "user_reg_A_{la}", with "la" defaulting to "1". The
 * form itself is the NewsletterRegistration control declared for the page.
 */
using System;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Page for the PublicForms registration feature
    /// </summary>
	public partial class RegistrationPage : System.Web.UI.Page
	{
        Utility Utility = new Utility();
        UtilityCheck UtilityCheck = new UtilityCheck();
        protected Field CULabelling;
        protected Language CULanguage;

		protected void Page_Load(object sender, EventArgs e)
		{
            CULanguage = new Language();
            CULabelling = new Field();

            UtilityCheck.CheckURL();

            // A missing "ln" passes an empty string, leaving the choice to GetActiveLanguage.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Utility.GetQueryString("ln", "")));
            // Any "la" value is appended to the set name as it is.
            CULabelling.LoadByName("user_reg_A_" + Utility.GetQueryString("la", "1"));

            Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;
        }
	}
}
