/*
 * Lists newsletter deliveries of a chosen folder in a sortable, pageable grid with a radio button
 * per row, and builds a showreport.aspx request for the checked newsletter with the chosen report
 * kind, type and language. Sort state lives in plain fields that reset to delivery_date, desc and
 * index 2 on every request. BoundCompareGrid copies them into view state each time it binds, and
 * RestoreSort copies them back. The paging and folder handlers call RestoreSort before binding,
 * while the sort handler reads view state directly to decide the direction. Pages are always 20
 * rows.
 */
using Renmenex.ContentUpdate;
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Renmenex.Reports.UI.tool.Reports
{
    public partial class Newsletter_Address_DS : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Int32 MaskLanguage;
        protected DataSet RSSource;
        protected string RubricID, TemplateRubricID, ObjID, CUObjID, PageText, PublicFolder;
        /// <summary>
        /// These defaults apply on every request until RestoreSort or CompareGrid_Sorting replaces
        /// them; the initial direction is lower-case desc.
        /// </summary>
        protected int sortIndex = 2;
        protected string sortExpression = "delivery_date";
        protected string sortDirection = "desc";

        private UtilityReport UtilityReport = new UtilityReport();
        protected void Page_Load(object sender, EventArgs e)
        {
            MaskLanguage = 0;
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
                // does nothing
            }

            // Created after the try so it exists even when the language lookup failed.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            RubricID = Request.QueryString["rid"];
            TemplateRubricID = Request.QueryString["tid"];
            PublicFolder = Request.QueryString["pf"];
            CUObjID = Request.QueryString["oid"];

            // Tabs lead to the _ds overview and compare pages, passing oid and pf along.
            Tab1.Attributes.Add("href", "newsletter_overview_ds.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&pf=" + HttpUtility.UrlEncode(PublicFolder));
            Tab2.Attributes.Add("href", "newsletter_compare_ds.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&pf=" + HttpUtility.UrlEncode(PublicFolder));

            // Runs on every request, so localized texts and grid headers are set on postbacks too.
            Labelling();

            if (!IsPostBack)
            {
                InitList();
                BoundCompareGrid();
            }
        }

        private void Labelling()
        {
            this.Page.Title = CULabelling.getString("RenmenexReportLabel");
            ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
            TitleLabel.InnerText = CULabelling.getString("StatisticsLabel") + " - " + CULabelling.getString("NewsletterLabel");
            Tab1.InnerText = CULabelling.getString("OverviewLabel");
            Tab2.InnerText = CULabelling.getString("CompareLabel");
            Tab3.InnerText = CULabelling.getString("AddressDataLabel");
            TitlePartLabel.InnerText = CULabelling.getString("NewsletterLabel");
            StatisticLabel.InnerText = CULabelling.getString("StatisticsLabel");
            TypeLabel.InnerText = CULabelling.getString("StatisticTypeLabel");
            LanguageLabel.InnerText = CULabelling.getString("LanguageLabel");
            PathLabel.InnerText = CULabelling.getString("ArchiveLabel");
            GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
            PageText = CULabelling.getString("PageLabel");

            // Labelling For Grids

            CompareGrid.Columns[0].HeaderText = CULabelling.getString("NewsletterLabel");
            CompareGrid.Columns[1].HeaderText = CULabelling.getString("PreviewLabel");
            CompareGrid.Columns[2].HeaderText = CULabelling.getString("DeliveryLabel");
            CompareGrid.Columns[3].HeaderText = CULabelling.getString("SentLabel");
        }

        private void InitList()
        {
            StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("ContactAndCompanyEmailLabel"));
            StatisticTypeDropDown.Items[0].Value = "0";
            StatisticTypeDropDown.Items[0].Selected = true;

            StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("ContactAndCompanyMailingLabel"));
            StatisticTypeDropDown.Items[1].Value = "1";

            StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("ContactAndCompanyPhoneLabel"));
            StatisticTypeDropDown.Items[2].Value = "2";

            StatisticTypeDropDown.Items.Insert(3, CULabelling.getString("ContactAllRecipientLabel"));
            StatisticTypeDropDown.Items[3].Value = "3";


            // Only the "all" entry exists here, so actiontype is sent as 0.
            TypeDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            TypeDropDown.Items[0].Value = "0";
            TypeDropDown.Items[0].Selected = true;


            Languages languages = new Languages();
            languages.Load(0);
            LanguageDropDown.Items.Clear();
            LanguageDropDown.AppendDataBoundItems = true;
            LanguageDropDown.DataSource = languages;
            LanguageDropDown.DataTextField = "Name";
            LanguageDropDown.DataValueField = "ID";
            // Inserted before DataBind while AppendDataBoundItems is on, so value 99 stays first
            // and the languages follow it.
            LanguageDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            LanguageDropDown.Items[0].Value = "99";
            LanguageDropDown.Items[0].Selected = true;
            LanguageDropDown.DataBind();

            // Convert.ToInt32 turns a missing oid into 0 and throws on a non-numeric one.
            Obj aktObj = new Obj(Convert.ToInt32(CUObjID));
            NLKatDropDownList.DataSource = aktObj.Rubrics.NaviRubrics;
            NLKatDropDownList.DataTextField = "ObjName";
            NLKatDropDownList.DataValueField = "id";
            NLKatDropDownList.DataBind();
            // The prompt entry carries CUObjID itself and, sitting at index 0, is what the grid is
            // first bound with.
            NLKatDropDownList.Items.Insert(0, new ListItem(CULabelling.getString("SelectFolderLabel"), CUObjID));
        }

        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            // The checked radio from the grid posts as ShowReport; without one no redirect
            // happens.
            if (Request.Form["ShowReport"] != null && Request.Form["ShowReport"].Length > 0)
            {
                string reportType = "";
                // Any value other than 1, 2 or 3 selects the e-mail address report.
                switch (StatisticTypeDropDown.SelectedValue)
                {
                    case "1": reportType = "nl_newsletter_ad_mailing"; break;
                    case "2": reportType = "nl_newsletter_ad_phone"; break;
                    case "3": reportType = "nl_all_recipient"; break;   
                    default: reportType = "nl_newsletter_ad_email"; break;
                }

                string reportParams = "?report=" + reportType;

                reportParams += "&obj_id=" + HttpUtility.UrlEncode(Request.Form["ShowReport"]);
                reportParams += "&language_id=" + HttpUtility.UrlEncode(LanguageDropDown.SelectedValue);
                reportParams += "&actiontype=" + HttpUtility.UrlEncode(TypeDropDown.SelectedValue);

                Response.Redirect("showreport.aspx" + reportParams);
            }
        }

        private void BoundCompareGrid()
        {
            // Saving the current fields here is what lets the next postback restore or compare
            // them.
            this.ViewState["_sortExpression_"] = sortExpression;
            this.ViewState["_sortDirection_"] = sortDirection;
            this.ViewState["_sortIndex_"] = sortIndex;
            // Fixed page size; RowDataBound relies on it to turn a row's page position into its
            // list index.
            CompareGrid.PageSize = 20;
            RSSource = this.UtilityReport.GetDeliveryList(NLKatDropDownList.SelectedValue, sortExpression + " " + sortDirection);
            CompareGrid.DataSource = RSSource;
            CompareGrid.DataBind();
            CompareGrid.Visible = true;
        }

        protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
        {
            // The expression has the form "index field", e.g. "2 delivery_date".
            sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]); // extract the sort index of the sorting field
            sortExpression = e.SortExpression.Split(' ')[1]; // extract the sort expression of the sorting field
            if (e.SortExpression != string.Empty)
            {
                // Only a click on the stored field toggles, based on the stored direction; another
                // field keeps the default desc because RestoreSort is not called here. Example:
                // stored delivery_date/desc, a click on delivery_date gives ASC, another click
                // gives DESC, then a click on another field gives desc.
                if (sortExpression == this.ViewState["_sortExpression_"].ToString())
                {
                    sortDirection = this.ViewState["_sortDirection_"].ToString().ToUpperInvariant() == "DESC" ? "ASC" : "DESC"; //toggle the sort direction
                }
            }
            BoundCompareGrid();
        }

        protected void CompareGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            CompareGrid.PageIndex = e.NewPageIndex;
            // Without RestoreSort the defaults would overwrite the stored sort when
            // BoundCompareGrid saves them again.
            RestoreSort();
            BoundCompareGrid();
        }

        protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Position within the whole delivery list: row 5 on the third page is 5 + 20 × 2 = 45.
            int RowID = e.Row.RowIndex + CompareGrid.PageSize * CompareGrid.PageIndex;
            // Non-data rows report DataItemIndex -1 and are left alone.
            if (e.Row.DataItemIndex > -1)
            {
                if (e.Row.RowType == DataControlRowType.DataRow)
                {
                    string Additional = "";
                    // Pre-checks only the list's very first row, so a report can be built on page
                    // one without a choice.
                    if (RowID == 0) Additional = " checked=\"true\"";



                    System.Data.SqlClient.SqlParameter[] sqlParams = new System.Data.SqlClient.SqlParameter[1];
                    // Parameterized per-row lookup of this newsletter's deliveries with the fixed
                    // filter; each result adds one language preview link.
                    sqlParams[0] = new System.Data.SqlClient.SqlParameter("@ni", RSSource.Tables[0].Rows[RowID]["obj_id"]);
                    string Query = "SELECT newsletterdelivery_id, fk_language_id FROM NL_DELIVERY WHERE (newsletter_id = @ni) AND (obj_type = 23) AND (test = 1) AND (status > 2)";

                    System.Data.SqlClient.SqlDataReader LinkInfo;
                    LinkInfo = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Renmenex.Contact.DB.Connection, CommandType.Text, Query, sqlParams);
                    string Links = "";
                    string PublicURL = this.UtilityReport.GetNewsletterPublicURL(RSSource.Tables[0].Rows[RowID]["obj_id"].ToString());
                    while (LinkInfo.Read())
                    {
                        // Link values are URL-encoded, and the whole address is then
                        // attribute-encoded; the icon name includes the language id.
                        Links += "<a href=\"" + HttpUtility.HtmlAttributeEncode(PublicURL + "/cp.aspx?ln=" + HttpUtility.UrlEncode(LinkInfo["fk_language_id"].ToString()) + "&ni=" + HttpUtility.UrlEncode(LinkInfo["newsletterdelivery_id"].ToString())) + "\" target=\"_new\"><img src=\"" + HttpUtility.HtmlAttributeEncode("../img/class/class23-L" + LinkInfo["fk_language_id"] + ".gif") + "\" border=\"0\" /></a>";
                    }
                    LinkInfo.Close();

                    // Radio name ShowReport and the obj_id value are what GenerateButton_Click
                    // reads; the shared name makes the choice exclusive.
                    e.Row.Cells[0].Text = "<input id=\"NLID" + RowID + "\" type=\"radio\" name=\"ShowReport\" class=\"checkbox\" value=\"" + HttpUtility.HtmlAttributeEncode(RSSource.Tables[0].Rows[RowID]["obj_id"].ToString()) + "\"" + Additional + " /> " + HttpUtility.HtmlEncode(RSSource.Tables[0].Rows[RowID]["newsletter_title"].ToString());
                    e.Row.Cells[1].Text = Links;

                    try
                    {
                        // Unconvertible dates such as database nulls throw and are ignored, so the
                        // cell keeps its bound text.
                        e.Row.Cells[2].Text = Convert.ToDateTime(RSSource.Tables[0].Rows[RowID]["delivery_date"]).ToShortDateString();
                    }
                    catch { }
                }
            }
        }

        /// <summary>
        /// Render sorting icon
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void CompareGrid_RowCreated(object sender, GridViewRowEventArgs e)
        {
            // Prefixes the pager with the localized page word.
            if (e.Row.RowType == DataControlRowType.Pager)
                e.Row.Cells[0].Controls.AddAt(0, new Label { Text = PageText, CssClass = "GridPagerText" });
            if (e.Row.RowType == DataControlRowType.Header)
            {
                // Determine whether a sorting field exist or not 
                // to render the sorting icon
                if (string.Empty != sortExpression)
                {
                    // Marks the header cell at sortIndex with the direction as its class.
                    e.Row.Cells[sortIndex].CssClass = sortDirection; //.CssClass is used to determine the icon class image URL 
                }
            }
        }

        protected void NLKatDropDownList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Restores the stored sort so changing folders keeps the current order.
            RestoreSort();
            BoundCompareGrid();
        }

        private void RestoreSort()
        {
            // Each key is checked on its own; the index is unboxed as int, the type
            // BoundCompareGrid stores.
            if (this.ViewState["_sortExpression_"] != null) sortExpression = this.ViewState["_sortExpression_"].ToString();
            if (this.ViewState["_sortDirection_"] != null) sortDirection = this.ViewState["_sortDirection_"].ToString();
            if (this.ViewState["_sortIndex_"] != null) sortIndex = (int)this.ViewState["_sortIndex_"];
        }
    }
}
