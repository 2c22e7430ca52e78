public partial class Newsletter_Overview
{
    protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
    protected global::System.Web.UI.HtmlControls.HtmlForm Form1;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
    protected global::System.Web.UI.HtmlControls.HtmlTableCell Tab1;
    protected global::System.Web.UI.HtmlControls.HtmlAnchor Tab2;
    protected global::System.Web.UI.HtmlControls.HtmlAnchor Tab3;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl StatisticLabel;
    protected global::System.Web.UI.WebControls.DropDownList StatisticTypeDropDown;
    protected global::System.Web.UI.WebControls.Button GenerateButton;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl PathLabel;
    protected global::System.Web.UI.WebControls.DropDownList NLKatDropDownList;
    protected global::System.Web.UI.WebControls.GridView CompareGrid;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
}
