namespace Renmenex.Shop.Admin.UI.tool.ShopAdmin.controls
{
    /// <summary>
    /// The orders of the contact that OrdersPerUser shows: its markup lists the page's orders (OrderJson) and
    /// loads further pages and an order's lines through the page methods LoadOrders and GetProducts.
    /// </summary>
    public partial class OrdersList : System.Web.UI.UserControl
    {
    }
}
