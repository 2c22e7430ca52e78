namespace Renmenex.StatisticUI.Tools.STAT.controls
{
    public partial class ListStatsInfo
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divInfo;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblId;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liId;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblStatsName;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liStatsName;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblStatsGroup;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liStatsGroup;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblStatsTitle;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liStatsTitle;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblStatsDescription;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liStatsDescription;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblStartedBy;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liStartedBy;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblStartedDate;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liStartedDate;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblEndDate;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liEndDate;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl h2Selection;
        protected global::System.Web.UI.WebControls.Literal liSelection;
    }
}
