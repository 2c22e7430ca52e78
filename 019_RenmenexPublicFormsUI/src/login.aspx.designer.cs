namespace Renmenex.PublicForms.UI
{
    public partial class login
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead head;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected WebLogin WebLogin1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;
    }
}
