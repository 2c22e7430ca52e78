namespace Renmenex.PublicForms.UI
{
    public partial class ErrorPage
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead head;
        protected global::System.Web.UI.WebControls.Literal Favicon;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl LogoLabel;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor LogoUrl;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TextLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl FooterLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl FooterLinks;
    }
}
