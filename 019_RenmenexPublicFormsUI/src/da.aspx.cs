/*
 * Shows a thank-you page whose title, intro and footer come from a labelling set chosen by the
 * "la" query value. The language is the one given by "ln", or the default language.
 */
namespace Renmenex.PublicForms.UI
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    public class UserThanksPage : System.Web.UI.Page
    {
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected System.Web.UI.HtmlControls.HtmlHead head;
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;

        private Utility Utility = new Utility();

        protected void Page_Load(object sender, EventArgs e)
        {            
            CULanguage = new Renmenex.ContentUpdate.Language();
            CULabelling = new Renmenex.ContentUpdate.Field();

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Utility.GetQueryString("ln", Renmenex.ContentUpdate.UtilCommon.GetDefaultLanguage().ToString())));
            
            // The "la" value is appended to the set name, so la=2 loads "user_thanks_A_2" and a
            // missing value loads "user_thanks_A_1".
            CULabelling.LoadByName("user_thanks_A_" + Utility.GetQueryString("la", "1"));
            this.Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;
        }
    }
}
