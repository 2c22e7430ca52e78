/*
 * Code-behind of the statistics list page: it fills the page's headings and links with localized
 * text and records in session which view the page shows.
 */
namespace Renmenex.StatisticUI.Tools
{
    using System;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using Renmenex.ContentUpdate;

    public class ListStats : System.Web.UI.Page
    {
        protected HtmlHead Head1;
        protected HtmlForm form1;
        protected HtmlGenericControl lbStatH1;
        protected HtmlAnchor lbStat;
        protected HtmlAnchor lbStatStart;
        protected HtmlGenericControl lbStatStartLegend;
        protected HtmlTableCell tabSelection;
        protected HtmlAnchor lbStatDef;
        protected HtmlAnchor lbStatSelection;
        protected STAT.controls.ListStatsOverview ListStatsOverview1;
        protected STAT.controls.ListStatsRunning ListStatsRunning1;
        protected HtmlGenericControl footer;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Session["currentView"] is cleared only on the first request, and the query check
            // below runs after it, so a first visit with currentView=vwListStatsOverview still
            // ends with that view stored.
            if (!IsPostBack)
            {
                this.labelling();
                Session["currentView"] = null;
            }

            // Any other query value leaves the session entry unchanged, so postbacks keep the view
            // chosen earlier.
            if (Request.QueryString["currentView"] != null && Request.QueryString["currentView"] == "vwListStatsOverview")
            {
                Session["currentView"] = "vwListStatsOverview";
            }
        }

        private void labelling()
        {
            // Each text comes from Labelling by resource key; the Statistics key serves the link,
            // the heading and the footer.
            Labelling CULabelling = new Labelling();
            this.lbStat.InnerText = CULabelling.getString("Statistics");
            this.lbStatDef.InnerText = CULabelling.getString("CurrentStatistics");
            this.lbStatH1.InnerText = CULabelling.getString("Statistics");
            this.lbStatSelection.InnerText = CULabelling.getString("StatisticsProducedHis");
            this.lbStatStart.InnerText = CULabelling.getString("StatisticsStart");
            this.lbStatStartLegend.InnerText = CULabelling.getString("StatisticsOverview");
            this.footer.InnerText = CULabelling.getString("Statistics");
        }
    }
}
