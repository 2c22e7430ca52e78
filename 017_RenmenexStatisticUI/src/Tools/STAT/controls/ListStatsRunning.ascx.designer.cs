namespace Renmenex.StatisticUI.Tools.STAT.controls
{
    public partial class ListStatsRunning
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl StatisticsProducedHisLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ListCurStatisticsLabel;
        protected global::System.Web.UI.WebControls.Literal StstisticNotice;
        protected global::System.Web.UI.WebControls.LinkButton btnMyOwn;
        protected global::System.Web.UI.WebControls.LinkButton btnAll;
        protected global::System.Web.UI.WebControls.LinkButton btnSearch;
        protected global::System.Web.UI.WebControls.GridView gvStatsDef;
        protected global::System.Web.UI.WebControls.PlaceHolder plhInfo;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divBottomSearch;
        protected global::System.Web.UI.WebControls.LinkButton btnSearch2;
        protected global::System.Web.UI.WebControls.Panel pnlComfirmDelete;
        protected global::System.Web.UI.WebControls.Label lblConfirmDelete;
        protected global::System.Web.UI.WebControls.ImageButton ImageButton4;
        protected global::System.Web.UI.WebControls.Literal lblConfirmDeleteEntry;
        protected global::System.Web.UI.WebControls.Button btnComfirmDelete_Delete;
        protected global::System.Web.UI.WebControls.Button btnComfirmDelete_Cancel;
    }
}
