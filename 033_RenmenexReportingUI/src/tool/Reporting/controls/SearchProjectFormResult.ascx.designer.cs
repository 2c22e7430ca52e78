namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class SearchProjectFormResult
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl düdeldüdiv;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl Title;
        protected global::System.Web.UI.WebControls.LinkButton SearchFields;
        protected global::System.Web.UI.WebControls.GridView SearchResultGrid;
    }
}
