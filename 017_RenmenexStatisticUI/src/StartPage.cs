/*
 * The statistics start page. It hosts the StartStats, StatSelection and StatRights user controls
 * and decides which tabs to show. On the first request it fills the localized labels and clears
 * the stored view. A currentView query value can then set Session["currentView"] to one of two
 * view names. The selection and rights tabs appear only when a statistic ID can be found, either
 * in the query string or in StartStats' hidden field; the rights tab and control are then hidden
 * regardless. StartStats reaches the selection control through SetSelection.
 */
namespace Renmenex.StatisticUI
{
    using System;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using Renmenex.StatisticUI.Tools.STAT;

    public class StartPage : System.Web.UI.Page
    {
        public StatSelection StatSelection1;
        public StartStats StartStats1;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lbStatH1;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor lbStat;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor lbStatStart;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lbStatStartLegend;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor lbStatDef;
        protected global::System.Web.UI.HtmlControls.HtmlTableCell tabSelection;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor lbStatSelection;
        protected global::System.Web.UI.HtmlControls.HtmlTableCell tabRights;
        protected global::System.Web.UI.WebControls.Literal ltTabRights;
        protected global::Renmenex.StatisticUI.Tools.STAT.StatRights StatRights1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl footer;

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                labelling();
                // Clears any view left from an earlier visit. The query-string check below can
                // still set it again on this same request.
                Session["currentView"] = null;
            }

            if (Request.QueryString["currentView"] != null)
            {
                // Only vwSelection and vwRights are accepted. Any other value leaves the session
                // entry as it is.
                if (Request.QueryString["currentView"] == "vwSelection")
                    Session["currentView"] = "vwSelection";
                else if (Request.QueryString["currentView"] == "vwRights")
                    Session["currentView"] = "vwRights";
            }

            int statID = 0;
            // The query string is checked first and the hidden field second. The page's Load runs
            // before the control's Load, so on a first GET the hidden field is still empty and the
            // query string carries the ID. On postbacks the posted hidden value supplies it.
            if ((!string.IsNullOrEmpty(Request.QueryString["statid"])
                && int.TryParse(Request.QueryString["statid"], out statID))
                || (StartStats1.CurrentStatID.Value != "" && int.TryParse(StartStats1.CurrentStatID.Value, out statID)))
            {
                tabSelection.Visible = true;
                tabRights.Visible = true;
            }
            else
            {
                tabSelection.Visible = false;
                tabRights.Visible = false;
            }

            //08.10.2014 - Zunächst wird alles für die Rechtevergabe raus geschmissen
            tabRights.Visible = false;
            // The rights control is hidden on every request, whatever the tab logic above decided.
            StatRights1.Visible = false;
        }

        /// <summary>
        /// Send a statID for picking selection
        /// </summary>
        /// <param name="statID"></param>
        public void SetSelection(int statID)
        {
            // Called by StartStats through its proxy_SetSelection, once a statistic ID is known.
            StatSelection1.FromMain_LoadSelection(statID);
        }

        private void labelling()
        {
            // Each label is looked up by resource key. The Statistics key is reused for the link,
            // the heading and the footer.
            Labelling labelL = new Labelling();
            lbStat.InnerText = labelL.getString("Statistics");
            lbStatDef.InnerText = labelL.getString("StatisticsDefinition");
            lbStatH1.InnerText = labelL.getString("Statistics");
            lbStatSelection.InnerText = labelL.getString("Selections");
            lbStatStart.InnerText = labelL.getString("StatisticsStart");
            lbStatStartLegend.InnerText = labelL.getString("StatisticsStart");
            this.footer.InnerText = labelL.getString("Statistics");
            this.ltTabRights.Text = labelL.getString("Rights");
        }
    }
}
