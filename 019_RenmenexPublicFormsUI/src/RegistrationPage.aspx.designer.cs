namespace Renmenex.PublicForms.UI
{
    public partial class RegistrationPage
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead head;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected NewsletterRegistration NewsletterRegistration1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;
    }
}
