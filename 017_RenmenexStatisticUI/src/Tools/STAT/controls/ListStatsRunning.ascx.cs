/*
 * Shows the statistics currently being produced, either the current user's or everyone's, with
 * per-row info panels and a confirm step that aborts and then deletes a run. The filter lives in
 * ViewState as ContactUserId: btnMyOwn_Click stores the current contact id, btnAll_Click stores 0,
 * and GetResults passes that value to the running-statistics procedure. BindGrid reloads the list
 * from the procedure on each call, and binding adds one ListStatsInfo panel per row through
 * gvStatsDef_RowDataBound.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;
using Renmenex.ContentUpdate;

namespace Renmenex.StatisticUI.Tools.STAT.controls
{
    public partial class ListStatsRunning : System.Web.UI.UserControl
    {
        private Labelling CULabelling;

        /// <summary>
        /// On first load the view defaults to the user's own runs by calling btnMyOwn_Click
        /// directly, which also binds; on postbacks no bind happens here, and the handlers call
        /// BindGrid.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            Labelling();

            if (!Page.IsPostBack)
            {
                btnMyOwn_Click(null, null);
            }
        }

        /// <summary>
        /// For the pager row, a Refresh link and the text ' Page ' are placed in front of the first
        /// cell.
        /// </summary>
        protected void gvStatsDef_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Pager)
            {
                Panel pn = new Panel();
                pn.CssClass = "pageLeft";

                LinkButton lbRef = new LinkButton();
                lbRef.Text = "Refresh";
                lbRef.CommandName = "refresh";
                pn.Controls.Add(lbRef);
                Literal l = new Literal();
                l.Text = " Page ";
                pn.Controls.Add(l);

                e.Row.Cells[0].Controls.AddAt(0, pn);
            }
            else if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // Takes data-id from the row's first column by position, while the info panel
                // reads STAT_Data_Statistic_Id by name.
                DataRowView row = (DataRowView)e.Row.DataItem;
                e.Row.Attributes.Add("data-id", row.Row[0].ToString());
                ListStatsInfo info = (ListStatsInfo)Page.LoadControl("controls/ListStatsInfo.ascx");
                // DataRow is assigned before the panel is added, so it is set when the panel's
                // Page_Load runs.
                info.DataRow = row;
                plhInfo.Controls.Add(info);
            }
        }

        protected void btnSearch_Click(object sender, EventArgs e)
        {
            BindGrid();
            Session["currentView"] = "vwListStatsRunning";
        }

        /// <summary>
        /// Stores the row's id on the confirm button and shows the panel; the abort and delete
        /// happen in btnComfirmDelete_Delete_Click.
        /// </summary>
        protected void btnDelete_Click(object sender, EventArgs e)
        {
            ImageButton lb = (ImageButton)sender;
            btnComfirmDelete_Delete.CommandArgument = lb.CommandArgument;
            ShowConfirmDeletePanel(true);
            Session["currentView"] = "vwListStatsRunning";
        }

        /// <summary>
        /// Info panels are cleared first because each bind adds one per row.
        /// </summary>
        private void BindGrid()
        {
            plhInfo.Controls.Clear();
            gvStatsDef.DataSource = GetResults("StatisticName", 0, 15);
            gvStatsDef.DataBind();
        }

        /// <summary>
        /// Column indices 1 and 4 to 8 must match the column order in the markup.
        /// </summary>
        private void Labelling()
        {
            CULabelling = new Labelling();

            gvStatsDef.Columns[1].HeaderText = CULabelling.getString("No");

            gvStatsDef.Columns[4].HeaderText = CULabelling.getString("StatisticsTitle");
            gvStatsDef.Columns[5].HeaderText = CULabelling.getString("StatisticsName");
            gvStatsDef.Columns[6].HeaderText = CULabelling.getString("StatisticsGroup");
            gvStatsDef.Columns[7].HeaderText = CULabelling.getString("StartedBy");
            gvStatsDef.Columns[8].HeaderText = CULabelling.getString("StartedAt");


            StstisticNotice.Text = CULabelling.getString("StatisticsNotice");

            StatisticsProducedHisLabel.InnerText = CULabelling.getString("CurrentStatistics");
            ListCurStatisticsLabel.InnerText = CULabelling.getString("ListCurStatistics");

            btnSearch.Text = "<img src='../img/STAT/refresh.gif' atl='' border='0' />&nbsp;" + CULabelling.getString("AdUpdate");
            btnSearch2.Text = "<img src='../img/STAT/refresh.gif' atl='' border='0' />&nbsp;" + CULabelling.getString("AdUpdate");

            btnMyOwn.Text = CULabelling.getString("MyOwn");
            btnAll.Text = CULabelling.getString("All");

            lblConfirmDeleteEntry.Text = CULabelling.getString("DeleteConfirmMessage");
            lblConfirmDelete.Text = CULabelling.getString("CompiledAndCancel");
            btnComfirmDelete_Delete.Text = CULabelling.getString("YesClear");
            btnComfirmDelete_Cancel.Text = CULabelling.getString("NoClose");
        }

        /// <summary>
        /// Reads the mode from ViewState; a missing or unparseable value gives 0, the same value
        /// btnAll_Click stores.
        /// </summary>
        public DataView GetResults(string sortByField, int StartRow, int PageSize)
        {
            int iContactIdUser = 0;
            if (ViewState["ContactUserId"] != null)
            {
                int.TryParse(ViewState["ContactUserId"].ToString(), out iContactIdUser);
            }

            SqlParameter[] prms = new SqlParameter[2] {
                new SqlParameter("@iContactIdUser",iContactIdUser)
                ,new SqlParameter("@iLanguageId",Identity.ContentLanguageId)
            };

            string sql = @"udsp_STAT_StatisticDefinition_Running";

            DataSet ds = DB.GetDataset(sql, prms);
            if (ds.Tables.Count > 0)
            {
                divBottomSearch.Visible = ds.Tables[0].Rows.Count > 0;
                return ds.Tables[0].DefaultView;
            }
            divBottomSearch.Visible = false;
            return null;
        }

        /// <summary>
        /// Marks the run as aborted, then deletes it; if the status update throws, the delete is
        /// skipped. Exceptions are swallowed, and in every case the grid is rebound and the panel
        /// hidden. An id that does not parse becomes 0.
        /// </summary>
        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            try
            {
                Button btn = (Button)sender;
                int deleteStatId = 0;
                int.TryParse(btn.CommandArgument, out deleteStatId);

                UtilStat.UpdateStatStatus(deleteStatId, StatisticStatus.Abort);
                UtilStat.DeleteStat(deleteStatId);
            }
            catch { /*ignore*/ }
            finally
            {
                BindGrid();
                ShowConfirmDeletePanel(false);
            }
        }

        protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
        {
            BindGrid();
            ShowConfirmDeletePanel(false);
        }

        private void ShowConfirmDeletePanel(bool isShow)
        {
            pnlComfirmDelete.Visible = isShow;
        }

        /// <summary>
        /// Switches to the user's own runs: this button is disabled and given the 'disabled' class
        /// as the active choice, the current contact id is stored as the filter, and the grid is
        /// rebound.
        /// </summary>
        protected void btnMyOwn_Click(object sender, EventArgs e)
        {
            btnMyOwn.Enabled = false;
            btnMyOwn.Attributes.Add("class", "disabled");
            btnAll.Enabled = true;
            btnAll.Attributes.Add("class", "");
            Session["currentView"] = "vwListStatsRunning";
            this.ViewState["ContactUserId"] = Identity.ContactId;
            BindGrid();
        }

        /// <summary>
        /// Switches to all runs by storing 0 as the filter; the button states are the reverse of
        /// btnMyOwn_Click.
        /// </summary>
        protected void btnAll_Click(object sender, EventArgs e)
        {
            btnMyOwn.Enabled = true;
            btnMyOwn.Attributes.Add("class", "");
            btnAll.Enabled = false;
            btnAll.Attributes.Add("class", "disabled");
            Session["currentView"] = "vwListStatsRunning";
            this.ViewState["ContactUserId"] = 0;
            BindGrid();
        }
    }
}
