namespace Renmenex.StatisticUI.Tools.STAT.controls
{
    public partial class ListStatsOverview
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl StatisticsProducedHisLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl AvailableDownloadLabel;
        protected global::System.Web.UI.WebControls.TextBox txtStatsTitle;
        protected global::System.Web.UI.WebControls.TextBox txtStatsName;
        protected global::System.Web.UI.WebControls.TextBox txtStatsGroup;
        protected global::System.Web.UI.WebControls.TextBox txtContact;
        protected global::System.Web.UI.WebControls.TextBox txtFrom;
        protected global::System.Web.UI.WebControls.TextBox txtTo;
        protected global::System.Web.UI.WebControls.LinkButton btnSearch;
        protected Paging Paging1;
        protected global::System.Web.UI.WebControls.GridView gvStatsDef;
        protected global::System.Web.UI.WebControls.PlaceHolder plhInfo;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divBottomSearch;
        protected global::System.Web.UI.WebControls.LinkButton btnSearch2;
        protected Paging Paging2;
        protected global::System.Web.UI.WebControls.Panel pnlComfirmDelete;
        protected global::System.Web.UI.WebControls.Label lblConfirmDelete;
        protected global::System.Web.UI.WebControls.ImageButton ImageButton4;
        protected global::System.Web.UI.WebControls.Literal lblConfirmDeleteEntry;
        protected global::System.Web.UI.WebControls.Button btnComfirmDelete_Delete;
        protected global::System.Web.UI.WebControls.Button btnComfirmDelete_Cancel;
    }
}
