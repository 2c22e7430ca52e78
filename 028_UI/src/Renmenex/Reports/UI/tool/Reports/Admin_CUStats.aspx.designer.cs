namespace Renmenex.Reports.UI.tool.Reports
{
    public partial class Admin_CUStats
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::System.Web.UI.HtmlControls.HtmlTableCell Tab1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl StatisticTypeLabel;
        protected global::System.Web.UI.WebControls.DropDownList StatisticTypeDropDown;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DBTypeLabel;
        protected global::System.Web.UI.WebControls.DropDownList DBTypeDropDown;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DBModeLabel;
        protected global::System.Web.UI.WebControls.DropDownList DBModeDropDown;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DBInternalLabel;
        protected global::System.Web.UI.WebControls.DropDownList DBInternalDropDown;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DBUserLevelLabel;
        protected global::System.Web.UI.WebControls.DropDownList DBUserLevelDropDown;
        protected global::System.Web.UI.WebControls.Button GenerateButton;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
    }
}
