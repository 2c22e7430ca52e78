/*
 * A user control for starting a statistic run. The user searches statistic definitions in a paged
 * grid; clicking a row copies that definition into a new statistic through a stored procedure. The
 * user then edits its title, description, notification and output file type and saves them. The ID
 * of the statistic being worked on lives in the CurrentStatID hidden field, which StartPage also
 * reads to decide which tabs to show. When the first request carries a statid query value, that
 * statistic is loaded, and if it already has selections its ID is passed to the page's selection
 * control. The output file types are loaded once per visit, but the labels are set again on every
 * request.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Collections.Generic;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;

namespace Renmenex.StatisticUI
{
    public class StartStats : System.Web.UI.UserControl
    {
        public HiddenField CurrentStatID;
        protected Labelling CULabelling;
        protected HtmlGenericControl StatisticsSelectionLabelH2;
        protected HtmlGenericControl StatisticsSelectionLabel;
        protected TextBox txtStatsName;
        protected ImageButton searchByName;
        protected HtmlGenericControl StatisticsGroupLabel;
        protected TextBox txtStatsGroup;
        protected ImageButton searchByGroup;
        protected HtmlGenericControl CreatorLabel;
        protected TextBox txtContact;
        protected ImageButton searchByContact;
        protected HtmlGenericControl AddedLabel;
        protected TextBox txtCreatedDate;
        protected ImageButton searchByCreatedDate;
        protected HtmlGenericControl StatisticsPropertiesLabel;
        protected HtmlGenericControl StatisticsTitleLabel;
        protected TextBox txtStatTitleStart;
        protected RequiredFieldValidator RequiredFieldValidator1;
        protected HtmlGenericControl DesNoteLabel;
        protected TextBox txtStatNote;
        protected HtmlGenericControl OutputTypeLabel;
        protected DropDownList ddlFileType;
        protected HtmlGenericControl NotificationLabel;
        protected CheckBox cboSwitch;
        protected Literal lbNoticeTo;
        protected TextBox txtRecipients;
        protected Button btnGenerate;
        protected Button btnClose;
        protected Button btnReset;
        protected HtmlGenericControl result;
        protected ImageButton btnCloseSearchX;
        protected HtmlGenericControl SearchStatisticsLabel;
        protected LinkButton btnSearch;
        protected GridView gvStatsDef;
        protected PlaceHolder phdDataEmpty;
        protected LinkButton btnSearch3;
        protected LinkButton btnSearch2;
        protected Button btnCloseSearch;
        protected ObjectDataSource odsStats;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Must run before loadOutputFiletype, because that method reads CULabelling, which is
            // created here.
            this.Labelling();
            if (!IsPostBack)
            {
                txtStatsName.Attributes.Add("size", "50");
                txtRecipients.Attributes.Add("size", "50");
                txtStatsGroup.Attributes.Add("size", "50");
                txtContact.Attributes.Add("size", "50");
                txtStatTitleStart.Attributes.Add("size", "50");
                txtCreatedDate.Attributes.Add("size", "12");

                int statID = 0;

                loadOutputFiletype();

                if (!string.IsNullOrEmpty(Request.QueryString["statid"])
                    && int.TryParse(Request.QueryString["statid"], out statID))
                {
                    CurrentStatID.Value = statID.ToString();
                    loadStat(statID);
                    // The ID is handed to the page's selection control only when this statistic
                    // already has selections.
                    if (UtilStat.CountSelection(statID) > 0)
                    {
                        // proxy_SetSelection casts Page to StartPage, so the control only works
                        // when hosted on that page; any other host throws InvalidCastException.
                        proxy_SetSelection(statID);
                    }
                }
            }
        }

        protected void searchStart_Click(object sender, ImageClickEventArgs e)
        {
            result.Visible = true;
        }

        #region * GRID *

        protected void gvStatsDef_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Pager)
                return;

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // A click anywhere on the row posts back Select$rowIndex to the grid, which raises
                // gvStatsDef_SelectedIndexChanged. The target name is hard-coded, so it relies on
                // this control having the ID StartStats1 on the page.
                e.Row.Attributes.Add("onclick", string.Format("__doPostBack('StartStats1$gvStatsDef', 'Select${0}')", e.Row.RowIndex));
                // The cast requires the data source to yield DataRowView items, as DataTable or
                // DataSet results do. The StatID is stored on the row as data-id for the selection
                // handler.
                DataRowView mDataRowView = (DataRowView)e.Row.DataItem;
                e.Row.Attributes.Add("data-id", mDataRowView.Row["StatID"].ToString());
            }
        }

        protected void gvStatsDef_SelectedIndexChanged(object sender, EventArgs e)
        {
            GridViewRow row = gvStatsDef.SelectedRow;

            // Cells 1 to 3 hold name, group and contact. GridView renders an empty cell as &nbsp;,
            // which is removed here.
            txtStatsName.Text = row.Cells[1].Text.Trim().Replace("&nbsp;", "");
            txtStatsGroup.Text = row.Cells[2].Text.Trim().Replace("&nbsp;", "");
            txtContact.Text = row.Cells[3].Text.Trim().Replace("&nbsp;", "");
            DateTime date = DateTime.Now;
            // Cell 4 is parsed with the current culture and shown as dd.MM.yyyy. If it does not
            // parse, the box is cleared.
            if (DateTime.TryParse(row.Cells[4].Text.Trim(), out date))
            {
                txtCreatedDate.Text = date.ToString("dd.MM.yyyy");
            }
            else
            {
                txtCreatedDate.Text = "";
            }

            result.Visible = false;

            int DefStatID = 0;
            // If data-id is missing or not a number, TryParse leaves DefStatID at 0 and nothing is
            // copied.
            int.TryParse(row.Attributes["data-id"], out DefStatID);

            if (DefStatID != 0)
            {
                // The chosen definition is copied into a new statistic. Only the new ID is then
                // stored, so a later Generate updates the copy and not the definition.
                int n_StatID = CreateNewStat(DefStatID);
                UtilStat.CheckSelectionDetail(n_StatID, 90);

                if (n_StatID != 0)
                {
                    CurrentStatID.Value = n_StatID.ToString();
                }
                else
                {
                    CurrentStatID.Value = "";
                }
            }
        }

        protected void btnCloseSearch_Click(object sender, EventArgs e)
        {
            result.Visible = false;
        }

        #endregion

        private int CreateNewStat(int DefStatID)
        {
            try
            {
                // Three parameters in order: the definition ID, an output parameter for the new
                // ID, and the creator ID.
                SqlParameter[] spParams = new SqlParameter[3];

                string n_StatSql = "udsp_STAT_copy_def_selection";

                spParams[0] = new SqlParameter("@aDefStatID", DefStatID);

                SqlParameter oParamStatID = new SqlParameter("@oStatID", SqlDbType.BigInt);
                oParamStatID.Direction = ParameterDirection.Output;
                spParams[1] = oParamStatID;

                int creatorID = 0;
                // Without a logged-in contact the creator is sent as 0.
                if (Identity.ContactId != 0)
                {
                    creatorID = Identity.ContactId;
                }
                spParams[2] = new SqlParameter("@aCreatorID", creatorID);
                DB.Execute(n_StatSql, spParams);
                // The bigint output goes through a string into int.Parse. A NULL output or an ID
                // above Int32.MaxValue makes this throw, and the exception is wrapped below.
                return int.Parse(spParams[1].Value.ToString());
            }
            catch (Exception ex)
            {
                // Every failure is rethrown as a new Exception, with the original kept as the
                // inner exception.
                throw new Exception("Please handle your exception here", ex);
            }
        }

        protected void btnGenerate_Click(object sender, EventArgs e)
        {
            int statID = 0;

            // The update is saved only when the hidden field holds a number. Otherwise statID
            // stays 0, and both the save and the selection hand-off are skipped.
            if (!string.IsNullOrEmpty(CurrentStatID.Value) && int.TryParse(CurrentStatID.Value, out statID))
            {
                try
                {
                    #region * Initialisieren der SQL-Parameter *
                    SqlParameter[] spParams = new SqlParameter[6];
                    string StartStatUpdate_Sql = "udsp_STAT_update_stat_info";

                    spParams[0] = new SqlParameter("@aStatID", statID);
                    spParams[1] = new SqlParameter("@aStatName", txtStatTitleStart.Text);
                    spParams[2] = new SqlParameter("@aStatDescription", txtStatNote.Text);
                    spParams[3] = new SqlParameter("@aNotificationSwitch", cboSwitch.Checked);
                    spParams[4] = new SqlParameter("@aNotificationAddress", txtRecipients.Text);
                    // SelectedValue is the STAT_Code_OutputFileType_Id bound in
                    // loadOutputFiletype.
                    spParams[5] = new SqlParameter("@aOutputFileType", ddlFileType.SelectedValue);
                    #endregion



                    DB.Execute(StartStatUpdate_Sql, spParams);
                }
                catch (Exception ex)
                {
                    throw new Exception("Please handle your exception here", ex);
                }
            }

            // The view is set to vwStart whether or not a save took place.
            Session["currentView"] = "vwStart";

            if (statID > 0)
            {
                proxy_SetSelection(statID);
            }
        }

        private bool loadStat(int statID)
        {
            if(statID != 0)
            {
                // When the dictionary has any entries, all four keys read below must be present,
                // or a KeyNotFoundException is thrown.
                Dictionary<string, object> dict = UtilStat.LoadStat(statID);
                if (dict.Count > 0)
                {
                    txtStatTitleStart.Text = dict["StatisticTitle"].ToString();
                    txtStatNote.Text = dict["StatisticDescription"].ToString();
                    cboSwitch.Checked = DBTools.ToBoolean(dict["StatisticNotificationSwitch"]);
                    txtRecipients.Text = dict["StatisticNoficationAdresses"].ToString();

                    CurrentStatID.Value = statID.ToString();
                    // Generate is enabled only when CheckSelectionDetail accepts this statistic.
                    if (UtilStat.CheckSelectionDetail(statID, 90))
                    {
                        btnGenerate.Enabled = true;
                    }
                    else
                    {
                        btnGenerate.Enabled = false;
                    }
                }

            }
            return false;
        }

        private void proxy_SetSelection(int statID)
        {
            ((StartPage)this.Page).SetSelection(statID);
        }

        protected void btnReset_Click(object sender, EventArgs e)
        {
            // Redirecting without a query string drops the statid, so the next first-load pass
            // starts with an empty form.
            Response.Redirect("StartPage.aspx");
        }

        protected void btnClose_Click(object sender, EventArgs e)
        {
            Response.Redirect("ListStats.aspx");
        }

        private void loadOutputFiletype()
        {
            // The language ID is appended to the exec text as the procedure's second argument.
            string n_sql = "exec udsp_STAT_Get_OutputFileType 1, "+UtilStat.GetLanguageID();

            ddlFileType.DataSource = DBExt.SqlGetDataset(n_sql, null);
            ddlFileType.DataValueField = "STAT_Code_OutputFileType_Id";
            ddlFileType.DataTextField = "Text";
            ddlFileType.DataBind();

            this.OutputTypeLabel.InnerText = CULabelling.getString("OutputFileType");
        }

        private void Labelling()
        {
            CULabelling = new Labelling();
            this.StatisticsSelectionLabelH2.InnerText = CULabelling.getString("StatisticsSelection");
            this.StatisticsSelectionLabel.InnerText = CULabelling.getString("StatisticsSelection");
            this.StatisticsGroupLabel.InnerText = CULabelling.getString("StatisticsGroup");
            this.CreatorLabel.InnerText = CULabelling.getString("Creator");
            this.AddedLabel.InnerText = CULabelling.getString("Added");
            this.StatisticsPropertiesLabel.InnerText = CULabelling.getString("StatisticsProperties");
            this.StatisticsTitleLabel.InnerText = CULabelling.getString("StatisticsTitle");
            this.DesNoteLabel.InnerText = CULabelling.getString("DesNote");
            this.NotificationLabel.InnerText = CULabelling.getString("Notification");
            this.lbNoticeTo.Text = CULabelling.getString("NoticeTo");
            this.SearchStatisticsLabel.InnerText = CULabelling.getString("SearchStatistics");
            // LinkButton renders Text as HTML, so the image tag shows before the localized
            // caption. The same markup is used for all three refresh buttons.
            this.btnSearch.Text = "<img src='../img/STAT/refresh.gif' atl='' border='0' />&nbsp;" + CULabelling.getString("AdUpdate");
            this.btnSearch2.Text = "<img src='../img/STAT/refresh.gif' atl='' border='0' />&nbsp;" + CULabelling.getString("AdUpdate");
            this.btnSearch3.Text = "<img src='../img/STAT/refresh.gif' atl='' border='0' />&nbsp;" + CULabelling.getString("AdUpdate");
        }
        protected void gvStatsDef_PreRender(object sender, EventArgs e)
        {
            // The second refresh button is shown only when the grid has rows.
            if (gvStatsDef.Rows.Count > 0)
                btnSearch2.Visible = true;
            else
                btnSearch2.Visible = false;

            // 05.06.2014 Workaround fuer column been gone while paging
            GridViewRow pagerRow = gvStatsDef.BottomPagerRow;
            // Pager rows are forced visible, even when GridView would hide them, so the refresh
            // block that gvStatsDef_RowCreated inserts stays on screen.
            if (pagerRow != null && !pagerRow.Visible)
            {
                pagerRow.Visible = true;
            }
            pagerRow = gvStatsDef.TopPagerRow;
            if (pagerRow != null && !pagerRow.Visible)
            {
                pagerRow.Visible = true;
            }

            // With no rows, the empty-data placeholder is shown instead.
            if (gvStatsDef.Rows.Count == 0)
            {
                phdDataEmpty.Visible = true;
                return;
            }
            phdDataEmpty.Visible = false;
            


        }
        protected void gvStatsDef_RowCreated(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Pager)
            {
                Literal ltRefresh = new Literal();
                ltRefresh.Text = "<div style='width: auto; float: left;' class='refreshButton'></div>";
                // Inserted at index 0, so the refresh block comes before the page links in the
                // first pager cell.
                e.Row.Cells[0].Controls.AddAt(0,ltRefresh);
            }
        }
    }
}
