/*
 * Displays the login page labels from the "web_login_A_1" set. The language is taken from "lang"
 * or, when that parameter is absent, from "ln". The login itself is handled by the WebLogin
 * control declared for the page.
 */
using System;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Page for the PublicForms login feature
    /// </summary>
	public partial class login : System.Web.UI.Page
	{
        protected Field CULabelling;
        protected Language CULanguage;
        protected string Language;

        Utility Utility = new Utility();

		protected void Page_Load(object sender, EventArgs e)
		{
			CULanguage = new Language();
            CULabelling = new Field();

            Language = Utility.GetQueryString("lang", "");
            // Tests the raw query string for null, so an empty "lang=" keeps the empty value
            // instead of falling back to "ln".
            if (Request.QueryString["lang"] == null)
            {
                Language = Utility.GetQueryString("ln", "");
            }  
            
            // The chosen language string is resolved by GetActiveLanguage and converted to int
            // before the labels load.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Language));
            CULabelling.LoadByName("web_login_A_1");
            Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;
        
        
		}
	}
}
