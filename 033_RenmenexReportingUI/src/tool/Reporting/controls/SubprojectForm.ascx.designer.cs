namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class SubProjectForm
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::System.Web.UI.WebControls.GridView SubprojectGrid;
        protected global::System.Web.UI.WebControls.LinkButton NewSubProject;
    }
}
