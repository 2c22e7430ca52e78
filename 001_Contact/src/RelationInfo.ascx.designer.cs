public partial class infocontrols_RelationInfo
{
    protected global::System.Web.UI.HtmlControls.HtmlAnchor TitleLink;
    protected global::System.Web.UI.WebControls.GridView RelationGrid;
}
