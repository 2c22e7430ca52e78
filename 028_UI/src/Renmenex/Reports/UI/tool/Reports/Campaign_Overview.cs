/*
 * Campaign overview report page with the same campaign grid as the address page: active and
 * archive folders come from the oid and aid query values, and Generate redirects to
 * showreport.aspx with the nl_course_overview view, the checked campaign and optional dates.
 * BoundCompareGrid loads and binds the rows and saves the sort expression, direction and column
 * index to view state. RestoreSort reads all three back, so paging and switching folders keep the
 * current order and header mark. Sorting parses the clicked column, flips the direction when the
 * same column is clicked again, and rebinds.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.Labelling;
using System.Data.SqlClient;

namespace Renmenex.Reports.UI.tool.Reports
{
    public class Campaign_Overview : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Renmenex.Contact.Labelling DBLabelling;
        protected int MaskLanguage;
        UtilityReport UtilityReport = new UtilityReport();

        protected DataSet RSSource;
        protected int sortIndex = 1;
        protected string sortExpression = "Caption";
        protected string sortDirection = "asc";
        /// <summary>
        /// Active and archive folder IDs from the query string; they become the folder drop-down
        /// values and are carried on in the address tab link.
        /// </summary>
        protected string CUObjID;
        protected string CUArchivID;
        /// <summary>
        /// Pager caption from Labelling, shown by CompareGrid_RowCreated.
        /// </summary>
        protected string PageText;

        protected HtmlHead Head1;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleLabel;
        protected HtmlTableCell Tab1;
        protected HtmlAnchor Tab2;
        protected HtmlGenericControl TitlePartLabel;
        protected HtmlGenericControl StatisticTypeLabel;
        protected DropDownList StatisticTypeDropDown;
        protected CheckBox FromCheckBox;
        protected HtmlGenericControl DateFromLabel;
        protected TextBox DatumTextBox;
        protected CustomValidator cusvDateFrom;
        protected CheckBox ToCheckBox;
        protected HtmlGenericControl DateToLabel;
        protected TextBox DateToTextBox;
        protected CustomValidator cusvDateTo;
        protected Button GenerateButton;
        protected HtmlGenericControl PathLabel;
        protected DropDownList NLKatDropDownList;
        protected GridView CompareGrid;
        protected HtmlGenericControl ContainerInfoPanel;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Language 0 is used if Identity.UILanguageId throws; the exception is discarded.
            MaskLanguage = 0;
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {

            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            CUObjID = Request.QueryString["oid"];
            CUArchivID = Request.QueryString["aid"];

            // Set up only on the first request; postbacks rely on view state for the lists and
            // grid.
            if (!IsPostBack)
            {
                Labelling();
                InitList();
                BoundCompareGrid();
            }
        }
        private void Labelling()
        {
            Page.Title = CULabelling.getString("RenmenexReportLabel");
            ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
            TitleLabel.InnerText = CULabelling.getString("StatisticsLabel") + " - " + CULabelling.getString("AutoResponderCampaignLabel");
            Tab1.InnerText = CULabelling.getString("OverviewLabel");
            Tab2.InnerText = CULabelling.getString("AddressDataLabel");
            // Carries both folder IDs, URL-encoded, to the address page so it lists the same
            // folders.
            Tab2.Attributes.Add("href", "campaign_address.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&aid=" + HttpUtility.UrlEncode(CUArchivID));
            TitlePartLabel.InnerText = CULabelling.getString("AddressDataLabel");
            DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
            DateToLabel.InnerText = CULabelling.getString("DateToLabel");
            StatisticTypeLabel.InnerText = CULabelling.getString("StatisticsLabel");
            PathLabel.InnerText = CULabelling.getString("SelectFolderLabel");
            GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
            PageText = CULabelling.getString("PageLabel");
            cusvDateFrom.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
            cusvDateTo.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
            // Column 1 is the campaign column, whose cells RowDataBound replaces with radio
            // inputs.
            CompareGrid.Columns[0].HeaderText = "ID";
            CompareGrid.Columns[1].HeaderText = CULabelling.getString("CampaignLabel");
        }
        private void InitList()
        {
            // Only one statistic type exists, with value 0.
            StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("OverviewLabel"));
            StatisticTypeDropDown.Items[0].Value = "0";
            StatisticTypeDropDown.Items[0].Selected = true;

            NLKatDropDownList.Items.Insert(0, CULabelling.getString("ActiveLabel"));
            // Active (the oid value) is preselected, and its value goes directly into
            // GetCampaignList.
            NLKatDropDownList.Items[0].Value = CUObjID;
            NLKatDropDownList.Items[0].Selected = true;

            NLKatDropDownList.Items.Insert(1, CULabelling.getString("ArchiveLabel"));
            NLKatDropDownList.Items[1].Value = CUArchivID;
        }

        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            string viewName = "";
            // Both branches select nl_course_overview, so the drop-down value does not change the
            // report.
            switch (StatisticTypeDropDown.SelectedValue)
            {
                case "1":
                    viewName = "nl_course_overview";
                    break;
                default:
                    viewName = "nl_course_overview";
                    break;
            }
            string rpt = "?report=" + viewName;
            // Posted value of the checked ShowReport radio, i.e. the campaign's obj_id.
            rpt += "&obj_id=" + Request.Form["ShowReport"];

            // A date is sent only if its box is ticked and its text is not empty, otherwise 0;
            // e.g. neither ticked gives &to=0&from=0.
            if (ToCheckBox.Checked && DateToTextBox.Text != "")
            {
                rpt += "&to=" + DateToTextBox.Text;
            }
            else
            {
                rpt += "&to=0";
            }

            if (FromCheckBox.Checked && DatumTextBox.Text != "")
            {
                rpt += "&from=" + DatumTextBox.Text;
            }
            else
            {
                rpt +="&from=0";
            }
            Response.Redirect("showreport.aspx" + rpt);
        }
        private void BoundCompareGrid()
        {
            // All three sort values are saved before binding so RestoreSort and
            // CompareGrid_Sorting can read them on the next postback.
            this.ViewState["_sortExpression_"] = sortExpression;
            this.ViewState["_sortDirection_"] = sortDirection;
            this.ViewState["_sortIndex_"] = sortIndex;

            CompareGrid.PageSize = 20;

            // Passes the folder ID and a sort string such as Caption asc.
            RSSource = UtilityReport.GetCampaignList(NLKatDropDownList.SelectedValue, sortExpression + " " + sortDirection);
            CompareGrid.DataSource = RSSource;
            CompareGrid.DataBind();
        }

        protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
        {
            // Expects an index and a column name separated by white space, e.g. 1 Caption gives
            // sortIndex 1 and sortExpression Caption.
            sortIndex = Convert.ToInt32(e.SortExpression.Split()[0]);
            sortExpression = e.SortExpression.Split()[1];

            if (e.SortExpression != string.Empty)
            {
                // Repeating the saved column toggles the saved direction (DESC to ASC, anything
                // else to DESC); a new column starts at the default asc.
                if (sortExpression == this.ViewState["_sortExpression_"].ToString())
                {
                    sortDirection = this.ViewState["_sortDirection_"].ToString() == "DESC" ? "ASC" : "DESC";
                }
            }
            BoundCompareGrid();
        }
        protected void CompareGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            CompareGrid.PageIndex = e.NewPageIndex;
            // The page index is set first, then the saved sort is restored, so the new page keeps
            // the same order and header mark.
            RestoreSort();
            BoundCompareGrid();
        }
        protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Row number across pages: row 5 on page index 1 is 5 + 20 * 1 = 25 in RSSource.
            int i = e.Row.RowIndex + (CompareGrid.PageSize * CompareGrid.PageIndex);

            if (e.Row.DataItemIndex > -1)
            {
                string str = "";
                // Only the very first campaign is prechecked; rows on later pages render
                // unchecked.
                if (i == 0)
                {
                    str = " checked=\"true\"";
                }
                // Value and caption are encoded so that quotes or angle brackets in the data stay
                // text inside the radio markup.
                e.Row.Cells[1].Text = "<input id=\"NLID" + i + "\" type=\"radio\" name=\"ShowReport\" class=\"checkbox\" value=\"" + HttpUtility.HtmlAttributeEncode(RSSource.Tables[0].Rows[i]["obj_id"].ToString()) + "\"" + str + " /> " + HttpUtility.HtmlEncode(RSSource.Tables[0].Rows[i]["Caption"].ToString());
            }
        }
        protected void CompareGrid_RowCreated(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Pager)
                e.Row.Cells[0].Controls.AddAt(0, new Label { Text = PageText, CssClass = "GridPagerText" });
            if (e.Row.RowType == DataControlRowType.Header)
            {
                if (string.Empty != sortExpression)
                {
                    // Marks the sorted header with the direction as its CSS class; this runs
                    // inside BoundCompareGrid's DataBind, after the sort fields are final.
                    e.Row.Cells[sortIndex].CssClass = sortDirection;
                }
            }
        }

        protected void NLKatDropDownList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Restoring first keeps the user's sort when switching between the active and archive
            // folders.
            RestoreSort();
            BoundCompareGrid();
        }

        /// <summary>
        /// Each value is read back only if it is present in view state, otherwise the defaults
        /// Caption, asc and 1 stay; the int cast matches the int stored by BoundCompareGrid.
        /// </summary>
        private void RestoreSort()
        {
            if (this.ViewState["_sortExpression_"] != null && this.ViewState["_sortDirection_"] != null)
            {
                sortExpression = this.ViewState["_sortExpression_"].ToString();
                sortDirection = this.ViewState["_sortDirection_"].ToString();
            }
            if (this.ViewState["_sortIndex_"] != null)
            {
                sortIndex = (int)this.ViewState["_sortIndex_"];
            }
        }
    }
}
