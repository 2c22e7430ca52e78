/*
 * Renders an error page in the active language from the "user_error" labelling set, filling title,
 * intro, text, footer, favicons and logo. When the query string has both "msg" and "form" and msg
 * is "hash", CULabelling is reloaded with the "nl_Password_C_{form}" set. The body text is then
 * replaced by that set's ContactHashWrong message. Intro and text elements are hidden whenever
 * their label is empty.
 */
using System;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Page for the PublicForms error handling
    /// </summary>
	public partial class ErrorPage : System.Web.UI.Page
	{
	
        protected Field CULabelling;
        protected Language CULanguage;
        public string CurrentLanguage = string.Empty;

		protected void Page_Load(object sender, EventArgs e)
		{
            
            CULanguage = new Language();
            CULabelling = new Field();

            // An empty argument lets GetActiveLanguage choose the language; its result is
            // converted to int for LanguageCode.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(""));
            CULabelling.LoadByName("user_error");
            // Must follow the LanguageCode assignment, since the culture is derived from it.
            CurrentLanguage = Utility.GetLanguageCulture(CULabelling.LanguageCode);
            //==================================================
            //  Label
            //==================================================
            Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            IntroH2.Visible = (IntroH2.InnerHtml == "") ? false : true;
            TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
            // Hides the body text element when the label is empty; the "hash" case below repeats
            // this for its own text.
            TextLabel.Visible = (TextLabel.InnerHtml == "") ? false : true;
            FooterLabel.InnerHtml = CULabelling.Fields["FooterLabel"].Value;
            FooterLinks.InnerHtml = Utility.BuildFooterNavLink(CULabelling.ObjectSets["LinkList"]);
            // Adds one icon link tag for each favicon container, as on the other labelled pages.
            foreach (Container obj in CULabelling.ObjectSets["FaviconList"].Containers)
            {
                Favicon.Text +=
                    string.Format(
                        "<link rel=\"icon\" href=\"{0}\" sizes=\"{1}\" />",
                        obj.Fields["Icon"].Value,
                        obj.Fields["Size"].Value
                    );
            }
            // The logo link, target and alt text come from the "LogoURL" link; without a logo
            // image the logo element is hidden.
            if (CULabelling.Fields["Logo"].Value != string.Empty)
            {
                LogoUrl.HRef = CULabelling.Links["LogoURL"].Url;
                LogoUrl.Target = CULabelling.Links["LogoURL"].Properties["Target"].Value;
                LogoUrl.InnerHtml = string.Format(
                     "<img src=\"{0}\" alt=\"{1}\" />",
                    CULabelling.Fields["Logo"].Value,
                    CULabelling.Links["LogoURL"].Properties["Description"].Value
                );
            }
            else
            {
                LogoLabel.Visible = false;
            }
            // Both parameters must be present; only msg "hash" is handled, and any other message
            // keeps the default text.
            if (Request.QueryString["msg"] != null && Request.QueryString["form"] != null)
            {
                if (Request.QueryString["msg"] == "hash")
                {
                    // Reloading swaps the labelling set; values already copied into controls stay,
                    // and only TextLabel is overwritten from the password set.
                    CULabelling.LoadByName("nl_Password_C_" + Request.QueryString["form"]);
                    TextLabel.InnerHtml = CULabelling.Fields["ContactHashWrong"].Value;
                    TextLabel.Visible = (TextLabel.InnerHtml == "") ? false : true;
                }
            }
        }    
	}
}
