/*
 * Lists the produced statistics the current user can see, with search filters, two paired pagers,
 * per-row info panels, download buttons and a confirm-to-delete step. Page_Load relabels and binds
 * on every request before any click handler runs, so handlers that change filters, page or data
 * call BindGrid again to show the new state. BindGrid reads the filter textboxes and the page
 * index kept in ViewState, then calls GetResults, which runs the search procedure and sets up the
 * pagers. Binding raises gvStatsDef_RowDataBound for each row, which adds a ListStatsInfo panel to
 * plhInfo and arms the download buttons with an encoded id-and-path argument that the click
 * handlers decode.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;
using Renmenex.ContentUpdate;
using System.IO;

namespace Renmenex.StatisticUI.Tools.STAT.controls
{
    public partial class ListStatsOverview : System.Web.UI.UserControl
    {
        /// <summary>
        /// Rows per page, sent to the search procedure and to both pagers.
        /// </summary>
        private const int PageSize = 10;
        private Labelling CULabelling;

        #region Events

        /// <summary>
        /// On first load CurrentPageIndex is set after binding; the getter already returns "0"
        /// while ViewState is empty, so the first bind shows page 0 either way.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            Labelling();
            BindGrid();
            if (!Page.IsPostBack)
            {
                CurrentPageIndex = "0";
            }
        }

        /// <summary>
        /// For the pager row, a Refresh link with command name refresh and the text ' Page ' are
        /// placed in front of the first pager cell.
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
                // For a data row, the row is tagged with the statistic id and gets an info panel,
                // and the download buttons are enabled only when the zip file exists.
                DataRowView rowview = (DataRowView)e.Row.DataItem;
                e.Row.Attributes.Add("data-id", rowview.Row["STAT_Data_Statistic_Id"].ToString());
                // DataRow is assigned before the panel is added to plhInfo, so it is set by the
                // time the panel's Page_Load runs.
                ListStatsInfo info = (ListStatsInfo)Page.LoadControl("controls/ListStatsInfo.ascx");
                info.DataRow = rowview;
                plhInfo.Controls.Add(info);

                SqlParameter[] prms = new SqlParameter[2] { 
                     new SqlParameter("@stat_id",rowview.Row["STAT_Data_Statistic_Id"].ToString())
                    ,new SqlParameter("@lang_id",Renmenex.ContentUpdate.Identity.ContentLanguageId)
                };

                string sql = @"udsp_STAT_GetSelections";

                DataSet ds = DB.GetDataset(sql, prms);

                #region -- download --
                // The buttons are looked up in the row template, and each is armed only if it is
                // present and visible.
                ImageButton btnDownLoad = (ImageButton)e.Row.FindControl("btnDownLoad");
                ImageButton btnDownLoadZip = (ImageButton)e.Row.FindControl("btnDownLoadZip");

                // Output_Path and Output_FileName from the row go to OutputManager, which builds
                // the file path from the application root and these values; '.zip' is appended to
                // the result.
                Dictionary<string, object> data = new Dictionary<string, object>() { { "Output_Path", rowview["Output_Path"] }, 
                    { "Output_FileName", rowview["Output_FileName"] } };
                if (btnDownLoad != null && btnDownLoad.Visible)
                {
                    string filePath = OutputManager.GetOutputFullPath(Context.Server.MapPath("~/"), data) + ".zip";
                    FileInfo fileInfo = new System.IO.FileInfo(filePath);
                    if (fileInfo.Exists)
                    {
                        btnDownLoad.Enabled = true;
                        // The argument is the Base64 form of 'id*path', e.g. id 42 and path P give
                        // the encoding of '42*P'; the click handlers decode it and split it on '*'
                        // back into two parts.
                        btnDownLoad.CommandArgument = Utility.Base64Encode(string.Format("{0}*{1}", rowview["STAT_Data_Statistic_Id"].ToString(), filePath));
                    }
                    else { btnDownLoad.Enabled = false; }
                }

                if (btnDownLoadZip != null && btnDownLoadZip.Visible)
                {
                    string filePath = OutputManager.GetOutputFullPath(Context.Server.MapPath("~/"), data) + ".zip";
                    FileInfo fileInfo = new System.IO.FileInfo(filePath);
                    if (fileInfo.Exists)
                    {
                        btnDownLoadZip.Enabled = true;
                        btnDownLoadZip.CommandArgument = Utility.Base64Encode(string.Format("{0}*{1}", rowview["STAT_Data_Statistic_Id"].ToString(), filePath));
                    }
                    else { btnDownLoadZip.Enabled = false; }
                }
                #endregion
            }
        }

        /// <summary>
        /// Decodes the 'id*path' argument. With exactly two parts, it logs the download for the
        /// current contact and redirects to GetUnzip.ashx with the id. Response.Redirect(string)
        /// ends the response, so the rebind and session lines after it run only when the argument
        /// does not split into two parts.
        /// </summary>
        protected void btnDownload_Click(object sender, EventArgs e)
        {
            ImageButton lb = (ImageButton)sender;
            string strParam = lb.CommandArgument;
            strParam = UtilStat.__Base64Decode2(strParam);
            int statId = 0;
            string fileZipPath = string.Empty;
            // Empty pieces are dropped, so an argument with an empty id or path yields fewer than
            // two parts and nothing is logged.
            string[] param = strParam.Split("*".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            if (param.Length == 2)
            {
                // An id that does not parse stays 0 and is logged as 0.
                int.TryParse(param[0], out statId);
                fileZipPath = param[1];

                string insertdownloadlog_sql = @"udsp_STAT_Insert_DownloadLog";
                SqlParameter[] prms = new SqlParameter[3] { 
                     new SqlParameter("@statid",statId)
                    ,new SqlParameter("@contactid",Identity.ContactId)
                    ,new SqlParameter("@date",DateTime.Now)
                };
                DBExt.SpExecute(insertdownloadlog_sql, prms);

                Response.Redirect("GetUnzip.ashx?statid=" + statId);
            }
            BindGrid();
            Session["currentView"] = "vwListStatsOverview";
        }

        /// <summary>
        /// Sends the zip file itself instead of redirecting, but only when the decoded path
        /// resolves inside the application folder.
        /// </summary>
        protected void btnDownloadZip_Click(object sender, EventArgs e)
        {
            ImageButton lb = (ImageButton)sender;
            string strParam = lb.CommandArgument;
            strParam = UtilStat.__Base64Decode2(strParam);
            int statId = 0;
            string fileZipPath = string.Empty;
            string[] param = strParam.Split("*".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            if (param.Length == 2)
            {
                int.TryParse(param[0], out statId);
                fileZipPath = param[1];

                if (IsUnderApplicationRoot(fileZipPath))
                {
                    // The normalized full path is used for reading, headers and sending, the same
                    // form that IsUnderApplicationRoot checked.
                    fileZipPath = Path.GetFullPath(fileZipPath);

                    string insertdownloadlog_sql = @"udsp_STAT_Insert_DownloadLog";
                    SqlParameter[] prms = new SqlParameter[3] { 
                         new SqlParameter("@statid",statId)
                        ,new SqlParameter("@contactid",Identity.ContactId)
                        ,new SqlParameter("@date",DateTime.Now)
                    };
                    DBExt.SpExecute(insertdownloadlog_sql, prms);

                    FileInfo f = new FileInfo(fileZipPath);
                    long s = f.Length;
                    // Clears buffered output so the file bytes form the whole body; Content-Length
                    // is taken from the file size on disk.
                    Response.ClearContent();

                    Response.ContentType = UtilStat.MimeType(Path.GetExtension(fileZipPath));
                    Response.AddHeader("Content-Disposition", string.Format("attachment; filename = {0}", Path.GetFileName(fileZipPath)));
                    Response.AddHeader("Content-Length", s.ToString("F0"));
                    Response.TransmitFile(fileZipPath);
                    // Response.End stops the request here, so the rebind below runs only when the
                    // argument or path check fails.
                    Response.End();
                }
            }
            BindGrid();
            Session["currentView"] = "vwListStatsOverview";
        }

        /// <summary>
        /// Compares normalized full paths case-insensitively against the application root. A
        /// separator is appended to the root so that a sibling folder sharing the prefix is
        /// rejected: root /site/ rejects /site2/x.zip, which a bare /site prefix would accept. Any
        /// exception while resolving a path returns false.
        /// </summary>
        private bool IsUnderApplicationRoot(string filePath)
        {
            try
            {
                string root = Path.GetFullPath(Context.Server.MapPath("~/"));
                if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
                {
                    root += Path.DirectorySeparatorChar;
                }
                string fullPath = Path.GetFullPath(filePath);
                return fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// A new search starts again from the first page.
        /// </summary>
        protected void btnSearch_Click(object sender, EventArgs e)
        {
            CurrentPageIndex = "0";
            BindGrid();
            Session["currentView"] = "vwListStatsOverview";
        }

        /// <summary>
        /// Deletion takes two steps: this handler copies the row's CommandArgument onto the confirm
        /// button and shows the panel, and btnComfirmDelete_Delete_Click does the actual delete.
        /// </summary>
        protected void btnDelete_Click(object sender, EventArgs e)
        {
            ImageButton lb = (ImageButton)sender;
            btnComfirmDelete_Delete.CommandArgument = lb.CommandArgument;
            ShowConfirmDeletePanel(true);
            Session["currentView"] = "vwListStatsOverview";
        }

        #endregion

        #region functions

        /// <summary>
        /// Clears the info panels first, because gvStatsDef_RowDataBound adds one per bound row and
        /// several binds in one request would otherwise stack them. A page index that does not
        /// parse falls back to 0.
        /// </summary>
        private void BindGrid()
        {
            plhInfo.Controls.Clear();
            int pageIndex = 0;
            int.TryParse(CurrentPageIndex, out pageIndex);
            gvStatsDef.DataSource = GetResults(txtStatsName.Text, txtStatsTitle.Text, txtStatsGroup.Text,
                txtContact.Text, txtFrom.Text, txtTo.Text, pageIndex, PageSize);
            gvStatsDef.DataBind();
        }

        /// <summary>
        /// Column indices 4 to 9 must match the column order in the markup. The search button texts
        /// hold an icon tag because LinkButton renders its Text as markup.
        /// </summary>
        private void Labelling()
        {
            CULabelling = new Labelling();

            gvStatsDef.Columns[4].HeaderText = CULabelling.getString("No");
            gvStatsDef.Columns[5].HeaderText = CULabelling.getString("StatisticsTitle");
            gvStatsDef.Columns[6].HeaderText = CULabelling.getString("StatisticsName");
            gvStatsDef.Columns[7].HeaderText = CULabelling.getString("StatisticsGroup");
            gvStatsDef.Columns[8].HeaderText = CULabelling.getString("Creator");
            gvStatsDef.Columns[9].HeaderText = CULabelling.getString("Added");

            StatisticsProducedHisLabel.InnerText = CULabelling.getString("StatisticsProducedHis");
            AvailableDownloadLabel.InnerText = CULabelling.getString("AvailableDownload");

            btnSearch.Text = "<img src='../img/STAT/refresh.gif' atl='' border='0' />&nbsp;" + CULabelling.getString("AdUpdate");
            btnSearch2.Text = "<img src='../img/STAT/refresh.gif' atl='' border='0' />&nbsp;" + CULabelling.getString("AdUpdate");

            lblConfirmDeleteEntry.Text = CULabelling.getString("DeleteConfirmMessage");
            lblConfirmDelete.Text = CULabelling.getString("StatisticsDelete");
            btnComfirmDelete_Delete.Text = CULabelling.getString("YesClear");
            btnComfirmDelete_Cancel.Text = CULabelling.getString("NoClose");

            Paging1.PageLabel = CULabelling.getString("Pages");
            Paging2.PageLabel = CULabelling.getString("Pages");
        }

        /// <summary>
        /// Null or empty filter strings are passed as empty strings. Date filters are expected as
        /// dd.MM.yyyy and converted to the 'u' universal sortable pattern (yyyy-MM-dd HH:mm:ssZ);
        /// text in any other form is passed on unchanged. The procedure also receives the current
        /// contact and content language, so results differ per user.
        /// </summary>
        public DataView GetResults(string iStatisticName, string iStatisticTitle, string iStatisticGroup,
            string iStatisticCreator, string iStatisticCreateDateFrom, string iStatisticCreateDateTo,
            int pageIndex, int pageSize)
        {
            if (string.IsNullOrEmpty(iStatisticName))
            {
                iStatisticName = "";
            }
            if (string.IsNullOrEmpty(iStatisticTitle))
            {
                iStatisticTitle = "";
            }
            if (string.IsNullOrEmpty(iStatisticGroup))
            {
                iStatisticGroup = "";
            }
            if (string.IsNullOrEmpty(iStatisticCreator))
            {
                iStatisticCreator = "";
            }
            if (string.IsNullOrEmpty(iStatisticCreateDateFrom))
            {
                iStatisticCreateDateFrom = "";
            }
            else
            {
                DateTime newValue = DateTime.Now;
                if (DateTime.TryParseExact(iStatisticCreateDateFrom, "dd.MM.yyyy", null, System.Globalization.DateTimeStyles.None, out newValue))
                {
                    iStatisticCreateDateFrom = newValue.ToString("u");
                }
            }
            if (string.IsNullOrEmpty(iStatisticCreateDateTo))
            {
                iStatisticCreateDateTo = "";
            }
            else
            {
                DateTime newValue = DateTime.Now;
                if (DateTime.TryParseExact(iStatisticCreateDateTo, "dd.MM.yyyy", null, System.Globalization.DateTimeStyles.None, out newValue))
                {
                    iStatisticCreateDateTo = newValue.ToString("u");
                }
            }
            SqlParameter[] prms = new SqlParameter[PageSize] {
                 new SqlParameter("@iStatisticName",iStatisticName)
                ,new SqlParameter("@iStatisticTitle",iStatisticTitle)
                ,new SqlParameter("@iStatisticGroup",iStatisticGroup)
                ,new SqlParameter("@iStatisticCreator",iStatisticCreator)
                ,new SqlParameter("@iStatisticCreateDateFrom",iStatisticCreateDateFrom)
                ,new SqlParameter("@iStatisticCreateDateTo",iStatisticCreateDateTo)
                ,new SqlParameter("@iContactIdUser",Identity.ContactId)
                ,new SqlParameter("@iLanguageId",Identity.ContentLanguageId)
                ,new SqlParameter("@iPageIndex",pageIndex)
                ,new SqlParameter("@iPageSize",pageSize)
            };

            string sql = @"udsp_STAT_StatisticDefinition_Overview_SearchList";

            DataSet ds = DB.GetDataset(sql, prms);
            if (ds.Tables.Count > 0)
            {
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // The total count is read from the first row's TotalRow column, and the pagers
                    // need it to work out the number of pages; with no rows the pagers are not set
                    // up.
                    string totalRow = ds.Tables[0].Rows[0]["TotalRow"].ToString();
                    InitPagingControl(int.Parse(totalRow), pageSize);
                }
                // The bottom search bar shows only when the page has rows; when no result table
                // comes back, the method returns null and the grid binds to nothing.
                divBottomSearch.Visible = ds.Tables[0].Rows.Count > 0;
                return ds.Tables[0].DefaultView;
            }
            divBottomSearch.Visible = false;
            return null;
        }

        /// <summary>
        /// Deletes the statistic whose id btnDelete_Click placed on this button; an id that does
        /// not parse becomes 0. Exceptions are swallowed, and in every case the grid is rebound and
        /// the panel hidden.
        /// </summary>
        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            try
            {
                Button btn = (Button)sender;
                int deleteStatId = 0;
                int.TryParse(btn.CommandArgument, out deleteStatId);

                UtilStat.DeleteStat(deleteStatId);
            }
            catch { /*ignore*/ }
            finally
            {
                BindGrid();
                ShowConfirmDeletePanel(false);
            }
        }

        /// <summary>
        /// Cancelling only rebinds and hides the panel; the id copied onto the confirm button is
        /// left in place.
        /// </summary>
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
        /// Both pagers get the same size, total and current index from ViewState and are refreshed,
        /// which keeps the top and bottom pagers in step. The PageIndexChanged handlers are
        /// attached here because event wiring is not kept between requests.
        /// </summary>
        private void InitPagingControl(int itemCount, int pageSize)
        {
            Paging1.Visible = true;
            Paging1.PageIndexChanged += Paging1_PageIndexChanged;
            Paging1.PageSize = pageSize;
            Paging1.RowCount = itemCount;
            Paging1.CurrentPageIndex = int.Parse(CurrentPageIndex);
            Paging1.Refresh();

            Paging2.Visible = true;
            Paging2.PageIndexChanged += Paging2_PageIndexChanged;
            Paging2.PageSize = pageSize;
            Paging2.RowCount = itemCount;
            Paging2.CurrentPageIndex = int.Parse(CurrentPageIndex);
            Paging2.Refresh();
        }

        /// <summary>
        /// Saves the chosen page in ViewState, refreshes both pagers so they agree, and rebinds to
        /// load that page.
        /// </summary>
        private void Paging1_PageIndexChanged(object sender, EventArgs e)
        {
            CurrentPageIndex = Paging1.CurrentPageIndex.ToString();
            Paging1.Refresh();
            Paging2.Refresh();
            Session["currentView"] = "vwListStatsOverview";
            BindGrid();
        }

        /// <summary>
        /// Same steps as Paging1_PageIndexChanged, for the bottom pager.
        /// </summary>
        private void Paging2_PageIndexChanged(object sender, EventArgs e)
        {
            CurrentPageIndex = Paging2.CurrentPageIndex.ToString();
            Paging1.Refresh();
            Paging2.Refresh();
            Session["currentView"] = "vwListStatsOverview";
            BindGrid();
        }

        /// <summary>
        /// Page index stored as a string in ViewState so it survives postbacks; a missing or empty
        /// value reads as "0", and InitPagingControl parses it with int.Parse.
        /// </summary>
        protected string CurrentPageIndex
        {
            get
            {
                if (ViewState["StatsOverview.CurrentPageIndex"] == null ||
                    ViewState["StatsOverview.CurrentPageIndex"].ToString() == String.Empty)
                {
                    return "0";
                }
                else
                {
                    return (string)ViewState["StatsOverview.CurrentPageIndex"];
                }
            }
            set
            {
                ViewState["StatsOverview.CurrentPageIndex"] = value;
            }
        }

        #endregion
    }
}
