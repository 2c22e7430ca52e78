namespace Renmenex.PublicForms.UI
{
    public partial class ForwardPage
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead head;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected NewsletterForward NewsletterForward1;
        protected NewsletterUserInfo NewsletterUserInfo1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;
    }
}
