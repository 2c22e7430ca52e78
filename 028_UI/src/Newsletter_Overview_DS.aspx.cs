/*
 * Shows a paged, sortable grid of newsletter deliveries for a chosen folder and sends the chosen
 * newsletter to showreport.aspx. Page_Load reads ids from the query string, builds the two sibling
 * tab links and sets captions on every request, then on the first request fills the folder list
 * and binds the grid. BoundCompareGrid loads RSSource and saves the current sort in view state.
 * The sorting, paging and folder handlers set the sort fields and rebind, and RowDataBound runs
 * one database query per row to render preview links and a radio button named ShowReport, whose
 * posted value GenerateButton_Click reads.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Labelling;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.Reports.UI;



public class Newsletter_Overview_DS : System.Web.UI.Page
{

    private UtilityReport UtilityReport = new UtilityReport();
    protected Renmenex.Labelling.Labelling CULabelling;
    protected int MaskLanguage;
    /// <summary>
    /// Header cell index that receives the sort CSS class; it resets to 2 on each request and only
    /// CompareGrid_Sorting changes it.
    /// </summary>
    protected int sortIndex = 2;
    /// <summary>
    /// Sort column and direction start at these defaults on every request; only view state carries
    /// the last bound values to the next postback.
    /// </summary>
    protected string sortExpression = "delivery_date";
    protected string sortDirection = "desc";
    /// <summary>
    /// Filled by BoundCompareGrid just before DataBind and read by CompareGrid_RowDataBound by
    /// absolute row index, so it must be loaded in the same request as the binding.
    /// </summary>
    protected DataSet RSSource;
    protected String RubricID;
    protected String TemplateRubricID;
    protected String ObjID;
    protected String CUObjID;
    /// <summary>
    /// Pager caption; set in Labelling and read by CompareGrid_RowCreated.
    /// </summary>
    protected String PageText;
    protected String PublicFolder;
    protected HtmlHead Head1;
    protected HtmlForm Form1;
    protected HtmlGenericControl TitleLabel;
    protected HtmlTableCell Tab1;
    protected HtmlAnchor Tab2;
    protected HtmlAnchor Tab3;
    protected HtmlGenericControl TitlePartLabel;
    protected HtmlGenericControl StatisticLabel;
    protected DropDownList StatisticTypeDropDown;
    protected Button GenerateButton;
    protected HtmlGenericControl PathLabel;
    protected DropDownList NLKatDropDownList;
    protected GridView CompareGrid;
    protected HtmlGenericControl ContainerInfoPanel;


    protected void Page_Load(object sender, EventArgs e)
    {
        // Page language
        MaskLanguage = 0;
        try { MaskLanguage = Identity.UILanguageId; }
        catch { }
        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

        //Requests
        RubricID = Request.QueryString["rid"];
        TemplateRubricID = Request.QueryString["tid"];
        PublicFolder = Request.QueryString["pf"];
        CUObjID = Request.QueryString["oid"];

        // insert navi links
        Tab2.Attributes.Add("href", "newsletter_compare_ds.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&pf=" + HttpUtility.UrlEncode(PublicFolder));
        // Both tab links carry oid and pf URL-encoded, so characters such as & inside them stay
        // within their own parameter.
        Tab3.Attributes.Add("href", "newsletter_address_ds.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&pf=" + HttpUtility.UrlEncode(PublicFolder));

        // Captions are set on every request, not only the first, so PageText is ready when
        // CompareGrid_RowCreated builds the pager during a rebind on postback.
        Labelling();

        // On postback the grid and the folder list keep their state; they are rebound only by the
        // sort, paging and folder handlers.
        if (!IsPostBack)
        {
            // fill downdown with content
            InitList();

            // fill comparegrid with content
            BoundCompareGrid();

        }
    }

    private void Labelling()
    {
        this.Page.Title = CULabelling.getString("RenmenexReportLabel");
        ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
        TitleLabel.InnerText = CULabelling.getString("StatisticsLabel") + " - " + CULabelling.getString("NewsletterLabel");
        this.Tab1.InnerText = CULabelling.getString("OverviewLabel");
        this.Tab2.InnerText = CULabelling.getString("CompareLabel");
        this.Tab3.InnerText = CULabelling.getString("AddressDataLabel");
        this.TitlePartLabel.InnerText = CULabelling.getString("NewsletterLabel");
        this.StatisticLabel.InnerText = CULabelling.getString("StatisticsLabel");
        this.PathLabel.InnerText = CULabelling.getString("ArchiveLabel");
        this.GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

        PageText = CULabelling.getString("PageLabel");

        // Headers are set by column position 0 to 3, matching the cells that
        // CompareGrid_RowDataBound fills.
        this.CompareGrid.Columns[0].HeaderText = CULabelling.getString("NewsletterLabel");
        this.CompareGrid.Columns[1].HeaderText = CULabelling.getString("PreviewLabel");
        this.CompareGrid.Columns[2].HeaderText = CULabelling.getString("DeliveryLabel");
        this.CompareGrid.Columns[3].HeaderText = CULabelling.getString("SentLabel");

    }

    private void InitList()
    {
        // Statistik drop down list
        this.StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("OverviewLabel"));
        this.StatisticTypeDropDown.Items[0].Value = "0";
        this.StatisticTypeDropDown.Items[0].Selected = true;
        this.StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("OverviewLabel") + " %-" + CULabelling.getString("AddressTypeLabel"));
        this.StatisticTypeDropDown.Items[1].Value = "1";

        // categories list
        Renmenex.ContentUpdate.Obj objFilterObj = new Renmenex.ContentUpdate.Obj(Convert.ToInt32(CUObjID));
        // The object above is built from oid; a missing oid converts to 0, and non-numeric text
        // makes Convert.ToInt32 throw a FormatException.
        this.NLKatDropDownList.AppendDataBoundItems = true;
        // The first item's value is oid itself and it is the default selection, so the first bind
        // lists deliveries for oid, with the navigation rubrics appended below it.
        this.NLKatDropDownList.Items.Add(new ListItem(CULabelling.getString("SelectFolderLabel"), CUObjID));
        this.NLKatDropDownList.DataSource = objFilterObj.Rubrics.NaviRubrics;
        this.NLKatDropDownList.DataTextField = "ObjName";
        this.NLKatDropDownList.DataValueField = "id";
        this.NLKatDropDownList.DataBind();
    }

    protected void GenerateButton_Click(object sender, EventArgs e)
    {
        // Nothing happens unless a ShowReport radio was posted. Those radios exist only in rows
        // rendered by CompareGrid_RowDataBound, and only the first row of page 0 is pre-checked.
        if (Request.Form["ShowReport"] != null && Request.Form["ShowReport"].Length > 0)
        {
            // Report code & page link
            string reportcode = "";
            // "1" gives nl_delivery_overview2 and any other value gives nl_delivery_overview; the
            // posted obj_id is appended unchanged.
            switch (StatisticTypeDropDown.SelectedValue)
            {
                case "1":
                    reportcode = "nl_delivery_overview2";
                    break;
                default:
                    reportcode = "nl_delivery_overview";
                    break;
            }
            string navigation = "?report=" + reportcode;
            // obj id
            navigation += "&obj_id=" + Request.Form["ShowReport"];

            Response.Redirect("showreport.aspx" + navigation);
        }
    }

    private void BoundCompareGrid()
    {
        // The sort is saved before binding because the fields return to their defaults on every
        // request. For example, after a sort by newsletter_title ASC, a later page change reads
        // those values back from here.
        ViewState["_sortExpression_"] = sortExpression;
        ViewState["_sortDirection_"] = sortDirection;

        // 20 rows per page; CompareGrid_RowDataBound uses this size to map grid rows to RSSource
        // rows.
        CompareGrid.PageSize = 20;
        // The sort is passed as "column direction", e.g. "delivery_date desc" on the first load,
        // and the folder comes from the list's current selection.
        RSSource = UtilityReport.GetDeliveryList(NLKatDropDownList.SelectedValue, sortExpression + " " + sortDirection);
        CompareGrid.DataSource = RSSource;
        CompareGrid.DataBind();
        CompareGrid.Visible = true;
    }

    protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
    {
        // SortExpression is expected as "cell-index column", so "2 delivery_date" gives sortIndex
        // 2 and the column delivery_date.
        sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
        sortExpression = e.SortExpression.Split(' ')[1];
        if (e.SortExpression != string.Empty)
        {
            // For the same column as the last bind, the direction becomes "ASC" when the stored
            // one is exactly "DESC" and "DESC" otherwise; a different column keeps the default
            // "desc".
            if (sortExpression == ViewState["_sortExpression_"].ToString())
            {
                sortDirection = ViewState["_sortDirection_"].ToString() == "DESC" ? "ASC" : "DESC";
            }
        }
        BoundCompareGrid();
    }

    protected void CompareGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
        CompareGrid.PageIndex = e.NewPageIndex;
        // Paging rebinds with the stored sort; ?? falls back to the field defaults when view state
        // holds no entry.
        sortExpression = (string)ViewState["_sortExpression_"] ?? sortExpression;
        sortDirection = (string)ViewState["_sortDirection_"] ?? sortDirection;
        BoundCompareGrid();
    }

    protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
        // RowIndex counts within the current page, so the page offset is added: row 5 on page
        // index 2 with 20 rows per page reads RSSource row 45.
        int index = e.Row.RowIndex + (CompareGrid.PageSize * CompareGrid.PageIndex);
        // DataItemIndex is -1 for header, footer and pager rows, so only data rows reach the
        // lookup.
        if (e.Row.DataItemIndex > -1)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // Count rows
                System.Data.SqlClient.SqlDataReader drSQL;
                string flags = "";
                SqlParameter[] spSQLParam = new SqlParameter[1];
                spSQLParam[0] = new SqlParameter("@ni", RSSource.Tables[0].Rows[index]["obj_id"]);
                // One query runs per data row, and each matching delivery adds a link to cp.aspx
                // under the newsletter's public URL with its language and delivery ids, plus a
                // language image. A row with no matches gets an empty preview cell.
                string commText = "SELECT newsletterdelivery_id, fk_language_id FROM NL_DELIVERY WHERE (newsletter_id = @ni) AND (obj_type = 23) AND (test = 1) AND (status > 2)";
                drSQL = SqlHelper.ExecuteReader(Renmenex.Contact.DB.Connection, CommandType.Text, commText, spSQLParam);
                string publicURL = UtilityReport.GetNewsletterPublicURL(RSSource.Tables[0].Rows[index]["obj_id"].ToString());
                while (drSQL.Read())
                {
                    flags += "<a href=\"" + HttpUtility.HtmlAttributeEncode(publicURL + "/cp.aspx?ln=" + drSQL["fk_language_id"] + "&ni=" + drSQL["newsletterdelivery_id"].ToString()) +
                        "\" target=\"_new\"><img src=\"../img/class/class23-L" + HttpUtility.HtmlAttributeEncode(drSQL["fk_language_id"].ToString()) + ".gif\" border=\"0\" /></a>";
                }
                // The reader is closed here, before the next row's query opens a new one.
                drSQL.Close();
                // Cell 0 becomes a radio named ShowReport with the row's obj_id as its value and
                // an id built from the absolute index. Only absolute row 0 is pre-checked, so
                // later pages start with none checked. The title is HTML-encoded.
                e.Row.Cells[0].Text = "<input id=\"NLID" + index + "\" type=\"radio\" name=\"ShowReport\" class=\"checkbox\" value=\"" + HttpUtility.HtmlAttributeEncode(RSSource.Tables[0].Rows[index]["obj_id"].ToString()) + "\"" + (index == 0 ? " checked=\"true\"" : "") + " /> " + HttpUtility.HtmlEncode(RSSource.Tables[0].Rows[index]["newsletter_title"].ToString());
                e.Row.Cells[1].Text = flags;
                // If delivery_date fails to convert, the error is swallowed and cell 2 keeps its
                // bound text.
                try
                {
                    e.Row.Cells[2].Text = Convert.ToDateTime(RSSource.Tables[0].Rows[index]["delivery_date"]).ToShortDateString();
                }
                catch { }
            }
        }
    }
    /// <summary>
    /// Pager rows get the PageText label before the page links. In the header, the cell at
    /// sortIndex gets a CSS class named after sortDirection, e.g. "desc"; because sortIndex is not
    /// kept, a paging postback marks cell 2.
    /// </summary>
    protected void CompareGrid_RowCreated(object sender, GridViewRowEventArgs e)
    {
        if (e.Row.RowType == DataControlRowType.Pager)
            e.Row.Cells[0].Controls.AddAt(0, new Label { Text = PageText, CssClass = "GridPagerText" });
        if (e.Row.RowType == DataControlRowType.Header)
        {
            if (string.Empty != sortExpression)
            {
                e.Row.Cells[sortIndex].CssClass = sortDirection;
            }
        }
    }
    /// <summary>
    /// Rebinds for the newly chosen folder. The sort fields are at their defaults here, so a folder
    /// change goes back to delivery_date desc.
    /// </summary>
    protected void NLKatDropDownList_SelectedIndexChanged(object sender, EventArgs e)
    {
        BoundCompareGrid();
    }
}
