namespace Renmenex.Shop.Admin.UI {
    public partial class OrdersPerUser {

        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;

        protected global::System.Web.UI.UserControl ContactTabBar;

        protected global::Renmenex.Shop.Admin.UI.tool.ShopAdmin.controls.OrdersList orders;
    }
}
