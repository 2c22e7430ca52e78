public partial class Activity_infocontrols_ProductInfo
{
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl ContainerDiv;
    protected global::System.Web.UI.HtmlControls.HtmlAnchor TitleLink;
    protected global::System.Web.UI.WebControls.GridView ProductGrid;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl DeletePanel;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl DeleteTitleLabel;
    protected global::System.Web.UI.WebControls.ImageButton DeleteCloseImageButton;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl DeleteTextLabel;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden productid;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden orderid;
    protected global::System.Web.UI.WebControls.Button DeleteDeleteButton;
    protected global::System.Web.UI.WebControls.Button DeleteCancelButton;
    protected global::OrderProductsEditor OrderProducts1;
}
