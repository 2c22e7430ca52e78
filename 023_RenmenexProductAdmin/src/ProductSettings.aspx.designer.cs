namespace Renmenex.ProductAdmin
{
    public partial class ProductSettings
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.ProductAdmin.UI.TabBar tabBar;
        protected global::System.Web.UI.WebControls.PlaceHolder phSubFunction;
    }
}
