/*
 * Campaign address-data report page that lists campaigns from an active or an archive folder in a
 * sortable, paged grid of radio buttons. On Generate, it redirects to showreport.aspx with the
 * chosen campaign, statistic view, language, action type and dates. The folder IDs arrive as oid
 * and aid on the query string; they become the folder drop-down's values and are carried on in the
 * link to campaign_overview.aspx. BoundCompareGrid loads the data, binds the grid and saves the
 * sort expression and direction to view state. The sorting, paging and folder handlers set the
 * page or sort fields and then call it, and RowDataBound and RowCreated run during that bind.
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
    public class Campaign_Address : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Renmenex.Contact.Labelling DBLabelling;
        protected int MaskLanguage;
        /// <summary>
        /// Data helper whose GetCampaignList supplies the grid rows.
        /// </summary>
        UtilityReport UtilityReport = new UtilityReport();

        /// <summary>
        /// The data set just bound; RowDataBound indexes its first table by absolute row number, so
        /// it must be the same set the grid is showing.
        /// </summary>
        protected DataSet RSSource;
        /// <summary>
        /// Header cell that gets the sort CSS class, taken from the first word of the sort
        /// expression.
        /// </summary>
        protected int sortIndex = 1;
        /// <summary>
        /// Defaults for the first load; page fields start fresh on every request, so these values
        /// apply again unless a handler reads back the view-state copies.
        /// </summary>
        protected string sortExpression = "Caption";
        protected string sortDirection = "asc";
        protected string CUObjID;
        protected string CUArchivID;
        /// <summary>
        /// Pager caption, filled in by Labelling and shown by CompareGrid_RowCreated.
        /// </summary>
        protected string PageText;

        protected HtmlHead Head1;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleLabel;
        protected HtmlAnchor Tab1;
        protected HtmlTableCell Tab2;
        protected HtmlGenericControl TitlePartLabel;
        protected HtmlGenericControl StatisticTypeLabel;
        protected DropDownList StatisticTypeDropDown;
        protected HtmlGenericControl TypeLabel;
        protected DropDownList TypeDropDown;
        protected HtmlGenericControl LanguageLabel;
        protected DropDownList LanguageDropDown;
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
            // Falls back to language 0 when Identity.UILanguageId throws; the exception is
            // discarded.
            MaskLanguage = 0;
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {

            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            // Read on every request so both IDs are set before Labelling and InitList use them.
            CUObjID = Request.QueryString["oid"];
            CUArchivID = Request.QueryString["aid"];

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
            // Both IDs are URL-encoded so the overview tab opens with the same folders.
            Tab1.Attributes.Add("href", "campaign_overview.aspx?oid="+HttpUtility.UrlEncode(CUObjID)+"&aid="+HttpUtility.UrlEncode(CUArchivID));
            Tab2.InnerText = CULabelling.getString("AddressDataLabel");
            TitlePartLabel.InnerText = CULabelling.getString("AddressDataLabel");
            TypeLabel.InnerText = CULabelling.getString("StatisticTypeLabel");
            LanguageLabel.InnerText = CULabelling.getString("LanguageLabel");
            DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
            DateToLabel.InnerText = CULabelling.getString("DateToLabel");
            StatisticTypeLabel.InnerText = CULabelling.getString("StatisticsLabel");
            PathLabel.InnerText = CULabelling.getString("SelectFolderLabel");
            PageText = CULabelling.getString("PageLabel");
            GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
            cusvDateFrom.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
            cusvDateTo.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
            // Column 0 gets a fixed header; column 1 is the campaign column whose cells
            // RowDataBound replaces with radio inputs.
            CompareGrid.Columns[0].HeaderText = "ID";
            CompareGrid.Columns[1].HeaderText = CULabelling.getString("CampaignLabel");
        }
        private void InitList()
        {
            // Statistic-type values 0, 1 and 2 select the email, mailing and phone views in
            // GenerateButton_Click.
            StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("ContactAndCompanyEmailLabel"));
            StatisticTypeDropDown.Items[0].Value = "0";
            StatisticTypeDropDown.Items[0].Selected = true;

            StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("ContactAndCompanyMailingLabel"));
            StatisticTypeDropDown.Items[1].Value = "1";

            StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("ContactAndCompanyPhoneLabel"));
            StatisticTypeDropDown.Items[2].Value = "2";

            // Action-type values 0 to 6 go unchanged into the report URL as actiontype.
            TypeDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            TypeDropDown.Items[0].Value = "0";
            TypeDropDown.Items[0].Selected = true;

            TypeDropDown.Items.Insert(1, CULabelling.getString("ReceivedLabel"));
            TypeDropDown.Items[1].Value = "1";

            TypeDropDown.Items.Insert(2, CULabelling.getString("BounceLabel"));
            TypeDropDown.Items[2].Value = "2";

            TypeDropDown.Items.Insert(3, CULabelling.getString("OpenLabel"));
            TypeDropDown.Items[3].Value = "3";

            TypeDropDown.Items.Insert(4, CULabelling.getString("UnsubscribeLabel"));
            TypeDropDown.Items[4].Value = "4";

            TypeDropDown.Items.Insert(5, CULabelling.getString("ClickLabel"));
            TypeDropDown.Items[5].Value = "5";

            TypeDropDown.Items.Insert(6, CULabelling.getString("ForwardLabel"));
            TypeDropDown.Items[6].Value = "6";

            //Languages
            Languages Languages = new Languages();
            // Load(0) fills the collection that is bound below through its Name and ID properties.
            Languages.Load(0);

            // Clear and AppendDataBoundItems keep the inserted All entry (value 99) at the top,
            // while DataBind appends each language after it instead of replacing the list.
            LanguageDropDown.Items.Clear();
            LanguageDropDown.AppendDataBoundItems = true;
            LanguageDropDown.DataSource = Languages;
            LanguageDropDown.DataTextField = "Name";
            LanguageDropDown.DataValueField = "ID";
            LanguageDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            LanguageDropDown.Items[0].Value = "99";
            LanguageDropDown.Items[0].Selected = true;

            LanguageDropDown.DataBind();

            NLKatDropDownList.Items.Insert(0, CULabelling.getString("ActiveLabel"));
            // The folder items' values are the oid and aid IDs themselves, so SelectedValue can go
            // straight into GetCampaignList; Active is preselected.
            NLKatDropDownList.Items[0].Value = CUObjID;
            NLKatDropDownList.Items[0].Selected = true;

            NLKatDropDownList.Items.Insert(1, CULabelling.getString("ArchiveLabel"));
            NLKatDropDownList.Items[1].Value = CUArchivID;
        }
        
        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            string viewName = "";
            // Value 1 picks the mailing view, 2 the phone view, and anything else, including 0,
            // the email view.
            switch (StatisticTypeDropDown.SelectedValue)
            {
                case "1":
                    viewName = "nl_course_ad_mailing";
                    break;
                case "2":
                    viewName = "nl_course_ad_phone";
                    break;
                default:
                    viewName = "nl_course_ad_email";
                    break;
            }
            string rpt = "?report=" + viewName;
            // ShowReport is the name shared by the grid's radio inputs, so the form carries the
            // obj_id of the checked one; if none is checked, nothing follows obj_id=.
            rpt += "&obj_id=" + Request.Form["ShowReport"];
            rpt += "&language_id=" + LanguageDropDown.SelectedValue;
            rpt += "&actiontype=" + TypeDropDown.SelectedValue;

            // A ticked box sends its text even when it is empty (giving to= with no value); an
            // unticked box sends 0.
            if (ToCheckBox.Checked)
            {
                rpt += "&to=" + DateToTextBox.Text;
            }
            else
            {
                rpt += "&to=0";
            }
            if (FromCheckBox.Checked)
            {
                rpt += "&from=" + DatumTextBox.Text;
            }
            else
            {
                rpt += "&from=0";
            }

            Response.Redirect("showreport.aspx" + rpt);
        }
        private void BoundCompareGrid()
        {
            // The sort used for this bind is saved first, so CompareGrid_Sorting on the next
            // postback can compare against it.
            this.ViewState["_sortExpression_"] = sortExpression;
            this.ViewState["_sortDirection_"] = sortDirection;

            // With 20 rows per page, a row on page p maps to data row RowIndex + 20 * p in
            // CompareGrid_RowDataBound.
            CompareGrid.PageSize = 20;

            // Sort is passed as one string, e.g. Caption asc on the first load.
            RSSource = UtilityReport.GetCampaignList(NLKatDropDownList.SelectedValue, sortExpression + " " + sortDirection);
            CompareGrid.DataSource = RSSource;
            CompareGrid.DataBind();
        }

        protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
        {
            // The sort expression must hold an index and a column name separated by white space,
            // e.g. 1 Caption gives sortIndex 1 and sortExpression Caption.
            sortIndex = Convert.ToInt32(e.SortExpression.Split()[0]);
            sortExpression = e.SortExpression.Split()[1];

            if (e.SortExpression != string.Empty)
            {
                // Clicking the saved column again flips the saved direction: DESC becomes ASC, and
                // anything else, including the initial asc, becomes DESC. A different column keeps
                // the default asc.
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
            // Only the expression and direction come back from view state; sortIndex keeps its
            // default of 1.
            sortExpression = this.ViewState["_sortExpression_"].ToString();
            sortDirection = this.ViewState["_sortDirection_"].ToString();
            BoundCompareGrid();
        }
        protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Absolute row in RSSource: e.g. row 3 on page index 2 is 3 + 20 * 2 = 43. The
            // DataItemIndex check below skips header, footer and pager rows.
            int i = e.Row.RowIndex + (CompareGrid.PageSize * CompareGrid.PageIndex);

            if (e.Row.DataItemIndex > -1)
            {
                string str = "";
                // Only the first row of the whole list is prechecked, so on later pages no radio
                // is checked until the user picks one.
                if (i == 0)
                {
                    str = " checked=\"true\"";
                }
                // The ShowReport name links the grid to GenerateButton_Click; obj_id and Caption
                // are encoded so that quotes or angle brackets in the data stay text.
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
                    // The sorted column's header gets the direction as its CSS class, e.g. DESC;
                    // this runs inside BoundCompareGrid's DataBind, after the sort fields are set.
                    e.Row.Cells[sortIndex].CssClass = sortDirection;
                }
            }
        }
        
        protected void NLKatDropDownList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Rebinds from the chosen folder; the sort fields hold their defaults on this request,
            // so the list comes back as Caption asc and that sort is saved to view state.
            BoundCompareGrid();
        }

    }
}
