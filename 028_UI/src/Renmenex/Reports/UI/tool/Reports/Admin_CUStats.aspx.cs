/*
 * Admin page that offers four database filters (type, mode, installation and user level) and turns
 * the chosen values into a db_custats request for showreport.aspx. Labels and list items are built
 * only on the first request. Later postbacks keep them and the user's selections, which the
 * generate button then reads. In every filter list the first, preselected entry is the AllLabel
 * one with value 999.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.Labelling;
using Renmenex.ContentUpdate;

namespace Renmenex.Reports.UI.tool.Reports
{
    public partial class Admin_CUStats : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;  // Labelling

        /// <summary>
        /// Stays 0 when the identity lookup below throws.
        /// </summary>
        protected int MaskLanguage = 0;

        protected string ObjID;

        /// <summary>
        /// Unlike the Belmelix page, labels are set only on the first load, because the label text
        /// is kept in view state.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {
            }

            CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);
            // The query-string indexer yields null for a missing obj_id, so ObjID ends up null
            // rather than "0" in that case.
            ObjID = "0";

            try
            {
                ObjID = Request.QueryString["obj_id"];
            }
            catch
            {
            }

            // Running Labelling and InitList again on a postback would insert the list items a
            // second time and reset the selections before GenerateButton_Click reads them.
            if (!Page.IsPostBack)
            {
                Labelling();

                InitList();
            }


        }
        private void Labelling()
        {
            Page.Title = CULabelling.getString("RenmenexReportLabel");
            ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");

            this.TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");
            this.Tab1.InnerText = CULabelling.getString("CUStatsLabel");
            this.TitlePartLabel.InnerText = CULabelling.getString("CUStatsLabel");

            this.StatisticTypeLabel.InnerText = CULabelling.getString("StatisticsLabel");
            this.DBTypeLabel.InnerText = CULabelling.getString("TypeLabel");
            this.DBModeLabel.InnerText = CULabelling.getString("ModeLabel");
            this.DBInternalLabel.InnerText = CULabelling.getString("InstallationLabel");
            this.DBUserLevelLabel.InnerText = CULabelling.getString("UserLevelLabel");

            GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

        }

        private void InitList()
        {
            // Only one statistic type is offered, and GenerateButton_Click does not read this
            // list, because the report name there is fixed.
            this.StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("ContactOverviewLabel"));
            this.StatisticTypeDropDown.Items[0].Value = "0";
            this.StatisticTypeDropDown.Items[0].Selected = true;

            // The codes given here are passed on unchanged as query values; 999 goes with the
            // AllLabel entry in each list.
            this.DBTypeDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            this.DBTypeDropDown.Items[0].Value = "999";
            this.DBTypeDropDown.Items[0].Selected = true;

            this.DBTypeDropDown.Items.Insert(1, CULabelling.getString("CustomerLabel"));
            this.DBTypeDropDown.Items[1].Value = "1";

            this.DBTypeDropDown.Items.Insert(2, CULabelling.getString("renmenexLabel"));
            this.DBTypeDropDown.Items[2].Value = "2";

            this.DBTypeDropDown.Items.Insert(3, CULabelling.getString("DemoLabel"));
            this.DBTypeDropDown.Items[3].Value = "3";

            this.DBTypeDropDown.Items.Insert(4, CULabelling.getString("TestLabel"));
            this.DBTypeDropDown.Items[4].Value = "4";

            this.DBModeDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            this.DBModeDropDown.Items[0].Value = "999";
            this.DBModeDropDown.Items[0].Selected = true;

            this.DBModeDropDown.Items.Insert(1, CULabelling.getString("ActiveLabel"));
            this.DBModeDropDown.Items[1].Value = "3";

            this.DBModeDropDown.Items.Insert(2, CULabelling.getString("MaintenanceLabel"));
            this.DBModeDropDown.Items[2].Value = "6";

            this.DBModeDropDown.Items.Insert(3, CULabelling.getString("OffLabel"));
            this.DBModeDropDown.Items[3].Value = "9";

            this.DBModeDropDown.Items.Insert(4, CULabelling.getString("DetailLabel"));
            this.DBModeDropDown.Items[4].Value = "99";

            this.DBInternalDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            this.DBInternalDropDown.Items[0].Value = "999";
            this.DBInternalDropDown.Items[0].Selected = true;

            this.DBInternalDropDown.Items.Insert(1, CULabelling.getString("ExternalLabel"));
            this.DBInternalDropDown.Items[1].Value = "0";

            this.DBInternalDropDown.Items.Insert(2, CULabelling.getString("InternalLabel"));
            this.DBInternalDropDown.Items[2].Value = "1";

            this.DBUserLevelDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            this.DBUserLevelDropDown.Items[0].Value = "999";
            this.DBUserLevelDropDown.Items[0].Selected = true;

            // User-level ranges are shown as literal text, not localised, and sent as codes 1 to
            // 3.
            this.DBUserLevelDropDown.Items.Insert(1, "1 - 4");
            this.DBUserLevelDropDown.Items[1].Value = "1";

            this.DBUserLevelDropDown.Items.Insert(2, "5 - 10");
            this.DBUserLevelDropDown.Items[2].Value = "2";

            this.DBUserLevelDropDown.Items.Insert(3, "11 - 100");
            this.DBUserLevelDropDown.Items[3].Value = "3";
        }

        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            string strReportType = "db_custats";

            // With every default left in place, the result is
            // ?report=db_custats&type=999&mode=999&internal=999&userlevel=999.
            string strUri = "?report=" + strReportType;
            strUri = strUri + "&type=" + DBTypeDropDown.SelectedValue;
            strUri = strUri + "&mode=" + DBModeDropDown.SelectedValue;
            strUri = strUri + "&internal=" + DBInternalDropDown.SelectedValue;
            strUri = strUri + "&userlevel=" + DBUserLevelDropDown.SelectedValue;


            Response.Redirect("showreport.aspx" + strUri);
        }
    }
}
