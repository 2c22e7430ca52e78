namespace Renmenex.PublicForms.UI
{
    public partial class NLOneClickUnsubscribe
    {
        protected System.Web.UI.WebControls.Literal intro;
        protected System.Web.UI.WebControls.Literal detail;
        protected System.Web.UI.HtmlControls.HtmlGenericControl furtherLinkContainer;
        protected System.Web.UI.WebControls.Literal lnkFurther;
        protected System.Web.UI.WebControls.Literal furtherDesc;
    }
}
