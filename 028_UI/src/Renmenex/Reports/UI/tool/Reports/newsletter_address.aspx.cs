/*
 * Lists newsletter deliveries of a chosen folder in a sortable, pageable grid and turns the
 * checked row plus the report kind, type and language choices into a showreport.aspx request.
 * Page_Load reads the ids from the query string, points the tab links at the sibling pages and
 * sets all texts on every request. On the first request it also fills the lists and binds the
 * grid. Sort field and direction live in view state through the two properties, so sorting, paging
 * and folder changes all rebind through BoundCompareGrid with the same ordering.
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
    public partial class Newsletter_Address : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Int32 MaskLanguage;
        /// <summary>
        /// Holds the delivery list of the last binding; RowDataBound indexes into it by absolute
        /// row number, so BoundCompareGrid must fill it in the same request before DataBind.
        /// </summary>
        protected DataSet RSSource;
        protected string RubricID, TemplateRubricID, ObjID, CUObjID, PageText, PublicFolder;
        /// <summary>
        /// Index of the header cell that gets the sort class; it is set only in CompareGrid_Sorting
        /// and not kept in view state, so each request starts again at 2.
        /// </summary>
        protected int sortIndex = 2;

        /// <summary>
        /// Sort field kept in view state across postbacks; falls back to delivery_date when nothing
        /// is stored yet.
        /// </summary>
        private string SortExpression
        {
            get
            {
                object exp = this.ViewState["NA_SortExpression_"];
                return exp == null ? "delivery_date" : exp.ToString();
            }
            set { this.ViewState["NA_SortExpression_"] = value; }
        }

        /// <summary>
        /// Sort direction kept in view state; falls back to DESC, so the first binding lists the
        /// latest delivery dates first.
        /// </summary>
        private string SortDirection
        {
            get
            {
                object dir = this.ViewState["NA_SortDirection_"];
                return dir == null ? "DESC" : dir.ToString();
            }
            set { this.ViewState["NA_SortDirection_"] = value; }
        }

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

            // Built outside the try, so a labelling object exists on every path before Labelling
            // and InitList use it.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            RubricID = Request.QueryString["rid"];
            TemplateRubricID = Request.QueryString["tid"];
            PublicFolder = Request.QueryString["pf"];
            CUObjID = Request.QueryString["oid"];

            Tab1.Attributes.Add("href", "newsletter_overview.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&pf=" + HttpUtility.UrlEncode(PublicFolder));
            Tab2.Attributes.Add("href", "newsletter_compare.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&pf=" + HttpUtility.UrlEncode(PublicFolder));

            // Texts, including the grid column headers, are set on every request, not only on the
            // first.
            Labelling();

            if (!IsPostBack)
            {
                InitList();
                BoundCompareGrid(SortExpression, SortDirection);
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
            // Header texts are set by column position 0 to 3; RowDataBound writes its own content
            // into cells 0 to 2 of the same columns.
            CompareGrid.Columns[1].HeaderText = CULabelling.getString("PreviewLabel");
            CompareGrid.Columns[2].HeaderText = CULabelling.getString("DeliveryLabel");
            CompareGrid.Columns[3].HeaderText = CULabelling.getString("SentLabel");
        }

        private void InitList()
        {
            // Insert with a string makes an item whose value equals its text, so each value is set
            // right after.
            StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("ContactAndCompanyEmailLabel"));
            StatisticTypeDropDown.Items[0].Value = "0";
            StatisticTypeDropDown.Items[0].Selected = true;

            StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("ContactAndCompanyMailingLabel"));
            StatisticTypeDropDown.Items[1].Value = "1";

            StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("ContactAndCompanyPhoneLabel"));
            StatisticTypeDropDown.Items[2].Value = "2";

            StatisticTypeDropDown.Items.Insert(3, CULabelling.getString("ContactAllRecipientLabel"));
            StatisticTypeDropDown.Items[3].Value = "3";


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


            Languages languages = new Languages();
            languages.Load(0);
            LanguageDropDown.Items.Clear();
            // Clearing first and appending data-bound items keeps the "all" entry with value 99 at
            // index 0 ahead of the loaded languages; with two languages the list becomes all,
            // first, second.
            LanguageDropDown.AppendDataBoundItems = true;
            LanguageDropDown.DataSource = languages;
            LanguageDropDown.DataTextField = "Name";
            LanguageDropDown.DataValueField = "ID";
            LanguageDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
            LanguageDropDown.Items[0].Value = "99";
            LanguageDropDown.Items[0].Selected = true;
            LanguageDropDown.DataBind();

            // A missing oid converts to 0; a non-numeric one throws here, and nothing in this
            // method catches it.
            Obj aktObj = new Obj(Convert.ToInt32(CUObjID));
            NLKatDropDownList.DataSource = aktObj.Rubrics.NaviRubrics;
            NLKatDropDownList.DataTextField = "ObjName";
            NLKatDropDownList.DataValueField = "id";
            NLKatDropDownList.DataBind();
            // Inserted after DataBind so the prompt sits at index 0 carrying CUObjID; with no
            // other selection it is the selected value, so the first grid shows deliveries for
            // that object itself.
            NLKatDropDownList.Items.Insert(0, new ListItem(CULabelling.getString("SelectFolderLabel"), CUObjID));
        }

        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            // ShowReport is the name of the radio buttons written in RowDataBound; if none was
            // posted the click does nothing.
            if (Request.Form["ShowReport"] != null && Request.Form["ShowReport"].Length > 0)
            {
                string reportType = "";
                // Type 0 and any unexpected value fall through to the e-mail address report.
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

        private void BoundCompareGrid(string sortExpression, string sortDirection)
        {
              // Stored first so the next sort click can compare against the field and direction
              // now shown.
              SortExpression = sortExpression;
              SortDirection = sortDirection;

              RSSource = this.UtilityReport.GetDeliveryList(NLKatDropDownList.SelectedValue, sortExpression + " " + sortDirection);
              int pageSize = GetPageSize(RSSource);
              CompareGrid.PageSize = pageSize;

              CompareGrid.DataSource = RSSource;
              CompareGrid.DataBind();
            CompareGrid.Visible = true;
        }

        /// <summary>
        /// A positive ContactActivityPaging setting wins; otherwise the page holds every row, or 20
        /// when there are none. Example: no setting and 35 rows give 35; setting "10" gives 10.
        /// </summary>
        private int GetPageSize(DataSet source)
        {
            int nrOfPages = source != null && source.Tables[0].Rows.Count > 0
                ? RSSource.Tables[0].Rows.Count : 20;

            int configPageSize = 0;
            int.TryParse(Renmenex.ContentUpdate.Utility.GetSettingValue("ContactActivityPaging"), out configPageSize);

            return configPageSize > 0 ? configPageSize : nrOfPages;            
        }
        
        protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
        {
            // Sort expressions have the form "index field", e.g. "2 delivery_date": the index
            // picks the header cell for the sort class, and the field is used for ordering.
            sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]); // extract the sort index of the sorting field

            string exp = e.SortExpression.Split(' ')[1]; // extract the sort expression of the sorting field

            // A new field starts ascending; clicking the stored field again flips DESC to ASC and
            // anything else to DESC. Example: stored delivery_date DESC, a click on delivery_date
            // gives ASC, and another click gives DESC.
            string dir = "ASC";
            if (exp.Equals(SortExpression, StringComparison.OrdinalIgnoreCase))
            {
                dir = (SortDirection == "DESC") ? "ASC" : "DESC";
            }
            BoundCompareGrid(exp, dir);
        }

        protected void CompareGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            CompareGrid.PageIndex = e.NewPageIndex;
            BoundCompareGrid(SortExpression, SortDirection);
        }

        protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Absolute index into RSSource, since the grid is bound to the whole list: row 3 on
            // the second page with page size 20 gives 3 + 20 × 1 = 23.
            int RowID = e.Row.RowIndex + CompareGrid.PageSize * CompareGrid.PageIndex;
            if (e.Row.DataItemIndex > -1)
            {
                if (e.Row.RowType == DataControlRowType.DataRow)
                {
                    string Additional = "";
                    // Only the first row of the whole list gets a pre-checked radio, so on the
                    // first page a report can be built without choosing.
                    if (RowID == 0) Additional = " checked=\"true\"";



                    System.Data.SqlClient.SqlParameter[] sqlParams = new System.Data.SqlClient.SqlParameter[1];
                    // One query per data row finds this newsletter's deliveries that match the
                    // fixed filter; each result becomes one preview link.
                    sqlParams[0] = new System.Data.SqlClient.SqlParameter("@ni", RSSource.Tables[0].Rows[RowID]["obj_id"]);
                    string Query = "SELECT newsletterdelivery_id, fk_language_id FROM NL_DELIVERY WHERE (newsletter_id = @ni) AND (obj_type = 23) AND (test = 1) AND (status > 2)";

                    System.Data.SqlClient.SqlDataReader LinkInfo;
                    LinkInfo = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Renmenex.Contact.DB.Connection, CommandType.Text, Query, sqlParams);
                    string Links = "";
                    string PublicURL = this.UtilityReport.GetNewsletterPublicURL(RSSource.Tables[0].Rows[RowID]["obj_id"].ToString());
                    while (LinkInfo.Read())
                    {
                        // The link target is the newsletter's public URL plus cp.aspx with
                        // language and delivery id, URL-encoded and then attribute-encoded; the
                        // icon file name is chosen by language id.
                        Links += "<a href=\"" + HttpUtility.HtmlAttributeEncode(PublicURL + "/cp.aspx?ln=" + HttpUtility.UrlEncode(LinkInfo["fk_language_id"].ToString()) + "&ni=" + HttpUtility.UrlEncode(LinkInfo["newsletterdelivery_id"].ToString())) + "\" target=\"_new\"><img src=\"" + HttpUtility.HtmlAttributeEncode("../img/class/class23-L" + LinkInfo["fk_language_id"] + ".gif") + "\" border=\"0\" /></a>";
                    }
                    LinkInfo.Close();

                    // Cell 0 becomes a radio button named ShowReport whose value is the row's
                    // obj_id, read back in GenerateButton_Click; all rows share the name, so only
                    // one can be checked. The title is HTML-encoded.
                    e.Row.Cells[0].Text = "<input id=\"NLID" + RowID + "\" type=\"radio\" name=\"ShowReport\" class=\"checkbox\" value=\"" + HttpUtility.HtmlAttributeEncode(RSSource.Tables[0].Rows[RowID]["obj_id"].ToString()) + "\"" + Additional + " /> " + HttpUtility.HtmlEncode(RSSource.Tables[0].Rows[RowID]["newsletter_title"].ToString());
                    e.Row.Cells[1].Text = Links;

                    try
                    {
                        // A value that does not convert to a date, such as a database null, throws
                        // and is swallowed, leaving the cell as the grid bound it.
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
            if (e.Row.RowType == DataControlRowType.Pager)
                e.Row.Cells[0].Controls.AddAt(0, new Label { Text = PageText, CssClass = "GridPagerText" });
            if (e.Row.RowType == DataControlRowType.Header)
            {
                // Determine whether a sorting field exist or not 
                // to render the sorting icon
                if (string.Empty != SortDirection)
                {
                    e.Row.Cells[sortIndex].CssClass = SortDirection; //.CssClass is used to determine the icon class image URL 
                }
            }
        }

        protected void NLKatDropDownList_SelectedIndexChanged(object sender, EventArgs e)
        {
            BoundCompareGrid(SortExpression, SortDirection);
        }
    }
}
