namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class SubProjectGrid
    {
        protected global::System.Web.UI.WebControls.GridView SubprojectGridView;
        protected global::System.Web.UI.WebControls.LinkButton toggleButton;
        protected global::System.Web.UI.HtmlControls.HtmlTableCell col1;
        protected global::System.Web.UI.HtmlControls.HtmlTableCell col2;
        protected global::System.Web.UI.HtmlControls.HtmlTableCell col3;
        protected global::System.Web.UI.HtmlControls.HtmlTableCell col4;
    }
}
