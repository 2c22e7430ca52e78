namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class ProjectServiceForm
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::System.Web.UI.WebControls.GridView DLGrid;
        protected global::System.Web.UI.WebControls.LinkButton NewDLButton;
    }
}
