/*
 * Lists the surveys for the rubric and archive given in the query string, lets the user pick one
 * by radio button and optionally limit it by dates, then redirects to showreport.aspx with these
 * choices. Page_Load sets every caption on each request, but fills the controls and binds the grid
 * only on first load. The sort column and direction are kept in ViewState between postbacks,
 * because the sort fields start again at their defaults on each request. The sorting and paging
 * handlers restore or change them and rebind. The radio buttons built in RowDataBound post their
 * survey_id under the name "report", which GenerateButton_Click reads.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Microsoft.ApplicationBlocks.Data;

using Renmenex.Labelling;

using Renmenex.ContentUpdate;

namespace Renmenex.Reports.UI.tool.Reports
{
    public class Survey_Overview : System.Web.UI.Page
    {
        private UtilityReport UtilityReport = new UtilityReport();
        protected Renmenex.Labelling.Labelling CULabelling; protected int MaskLanguage; protected DataSet RSSource;
        protected string RubricID, ArchivID, ObjID, PageText;
        /// <summary>
        /// sortIndex is the header cell index that gets the sort direction as its CSS class; the
        /// defaults give an ascending sort on survey_caption.
        /// </summary>
        protected int sortIndex = 0;
        protected string sortExpression = "survey_caption";
        protected string sortDirection = "asc";

        protected HtmlHead Head1;
        protected HtmlForm DeliveryOverviewForm;
        protected HtmlGenericControl TitleLabel;
        protected HtmlTableCell Tab1;
        protected HtmlAnchor Tab2;
        protected HtmlGenericControl TitlePartLabel;
        protected ValidationSummary summary;
        protected HtmlGenericControl StatisticLabel;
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
        protected GridView SurveyGrid;
        protected HtmlGenericControl ContainerInfoPanel;

        protected void Page_Load(object sender, EventArgs e)
        {
            MaskLanguage = 0;
            // Falls back to language 0 if reading the identity's UI language throws.
            try { MaskLanguage = Identity.UILanguageId; } catch { }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            RubricID = Request.QueryString["rid"];
            ArchivID = Request.QueryString["aid"];
            Tab2.Attributes.Add("href", "survey_address.aspx?rid=" + HttpUtility.UrlEncode(RubricID) + "&aid=" + HttpUtility.UrlEncode(ArchivID));

            // Runs on postbacks too, so captions and validator messages are set on every request.
            this.Labelling();

            if (!IsPostBack)
            {
                this.InitCalendar();
                this.InitList();
                this.BoundSurveyGrid();
            }
        }

        #region PRIVATE FUNCTIONS

        private void Labelling() {

            this.Page.Title = CULabelling.getString("RenmenexReportLabel");
            ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
            TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");
            Tab1.InnerText = CULabelling.getString("OverviewLabel");
            Tab2.InnerText = CULabelling.getString("AddressDataLabel");
            TitlePartLabel.InnerText = CULabelling.getString("SurveyLabel");
            StatisticLabel.InnerText = CULabelling.getString("StatisticsLabel");

            DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
            DateToLabel.InnerText = CULabelling.getString("DateToLabel");

            GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
            PageText = CULabelling.getString("PageLabel");

            SurveyGrid.Columns[0].HeaderText = CULabelling.getString("SurveyLabel");
            SurveyGrid.Columns[1].HeaderText = CULabelling.getString("FilledInLabel");
            SurveyGrid.Columns[2].HeaderText = CULabelling.getString("RegistrationLabel");

            cusvDateFrom.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
            cusvDateTo.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        }

        private void InitCalendar()
        {
            ToCheckBox.Checked = true;
        }

        private void InitList()
        {
            StatisticTypeDropDown.Items.Insert(0, ' ' + CULabelling.getString("OverviewLabel"));
            StatisticTypeDropDown.Items[0].Value = "0";
            StatisticTypeDropDown.Items[0].Selected = true;
        }
        #endregion

        #region WEBCONTROL EVENTS

        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            string ReportName = "sr_overview"; string Link = "";

            Link = "?report=" + ReportName;
            Link += "&rid=" + RubricID;
            Link += "&tid=" + ArchivID;
            // Reads the posted value of the radio group named "report", which is the chosen
            // survey_id, or "0" when none was posted.
            Link += "&obj_id=" + (Request.Form["report"] != null ? Request.Form["report"].ToString() : "0");

            // A bound is sent only when its checkbox is ticked and its text box is not empty;
            // otherwise 0 is passed.
            if (ToCheckBox.Checked && DateToTextBox.Text != "")
            {
                Link += "&to=" + DateToTextBox.Text;
            }
            else
            {
                Link += "&to=0";
            }

            if (FromCheckBox.Checked && DatumTextBox.Text != "")
            {
                Link += "&from=" + DatumTextBox.Text;
            }
            else
            {
                Link += "&from=0";
            }

            Response.Redirect("showreport.aspx" + Link);
        }
        #endregion

        #region TABLE DATA

        private void BoundSurveyGrid()
        {
            // Records the sort used for this binding, so the next postback can compare against it
            // or restore it.
            this.ViewState["_sortExpression_"] = sortExpression;
            this.ViewState["_sortDirection_"] = sortDirection;
            SurveyGrid.PageSize = 20;

            // The order string joins column and direction, e.g. "survey_caption asc" with the
            // defaults.
            RSSource = UtilityReport.GetSurveyList(RubricID, ArchivID, sortExpression + " " + sortDirection);
            SurveyGrid.DataSource = RSSource;
            SurveyGrid.DataBind();
            SurveyGrid.Visible = true;
        }

        protected void SurveyGrid_Sorting(object sender, System.Web.UI.WebControls.GridViewSortEventArgs e)
        {
            // SortExpression must hold "cellIndex column", e.g. "0 survey_caption" gives sortIndex
            // 0 and sortExpression "survey_caption"; a value without a space throws here.
            sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
            sortExpression = e.SortExpression.Split(' ')[1];
            if (e.SortExpression != String.Empty)
            {
                // Clicking the same column again flips the direction: a stored "DESC" becomes
                // "ASC", and anything else, including the initial lowercase "asc", becomes "DESC".
                // A different column keeps the default "asc".
                if (sortExpression == this.ViewState["_sortExpression_"].ToString())
                {
                    sortDirection = this.ViewState["_sortDirection_"].ToString() == "DESC" ? "ASC" : "DESC";
                }
            }
            this.BoundSurveyGrid();
        }

        protected void SurveyGrid_PageIndexChanging(object sender, System.Web.UI.WebControls.GridViewPageEventArgs e)
        {
            SurveyGrid.PageIndex = e.NewPageIndex;
            // Restores the sort from ViewState before rebinding; otherwise paging would fall back
            // to the default sort.
            sortExpression = this.ViewState["_sortExpression_"].ToString();
            sortDirection = this.ViewState["_sortDirection_"].ToString();
            this.BoundSurveyGrid();
        }

        protected void SurveyGrid_RowDataBound(object sender, System.Web.UI.WebControls.GridViewRowEventArgs e)
        {
            // Turns the row's position on the page into an index into the whole result, e.g. row 3
            // on the second page (PageIndex 1) gives 3 + 20 * 1 = 23. This relies on RSSource
            // being refilled earlier in the same request.
            int RowIndex = e.Row.RowIndex + (SurveyGrid.PageSize * SurveyGrid.PageIndex);

            if ((e.Row.DataItemIndex > -1))
            {
                if ((e.Row.RowType == DataControlRowType.DataRow))
                {
                    string strCheck = "";
                    // Only the very first survey overall is pre-selected, so the first page opens
                    // with a choice already made.
                    if (RowIndex == 0) { strCheck = "checked=\"true\""; }
                    // Replaces the cell with raw HTML for a radio input; the survey_id value and
                    // the caption are encoded before being written.
                    e.Row.Cells[0].Text = "<input id=\"NLID" + RowIndex + "\" type=\"radio\" name=\"report\" class=\"RadioButton\" value=\"" + HttpUtility.HtmlAttributeEncode(RSSource.Tables[0].Rows[RowIndex]["survey_id"].ToString()) + "\"" + strCheck + " /> " + HttpUtility.HtmlEncode(RSSource.Tables[0].Rows[RowIndex]["survey_caption"].ToString());
                }
            }
        }

        protected void SurveyGrid_RowCreated(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Pager)
                e.Row.Cells[0].Controls.AddAt(0, new Label { Text = PageText, CssClass = "GridPagerText" });
            if (e.Row.RowType == DataControlRowType.Header)
            {
                if (string.Empty != sortExpression)
                {
                    // Marks the sorted column's header with the direction string ("asc", "ASC" or
                    // "DESC") as its CSS class.
                    e.Row.Cells[sortIndex].CssClass = sortDirection;
                }
            }
        }

        #endregion
    }
}
