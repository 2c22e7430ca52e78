public partial class Activity_infocontrols_OrderInfo
{
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
    protected global::System.Web.UI.WebControls.GridView OrderGrid;
    protected global::System.Web.UI.WebControls.ImageButton NewImageButton;
    protected global::OrderProductsEditor OrderProducts1;
}
