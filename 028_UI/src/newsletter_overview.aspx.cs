/*
 * Shows a page that lists newsletter deliveries in a grid that can be sorted and paged, and sends
 * the chosen delivery to a report viewer. Page_Load reads the query string and sets the localized
 * texts on every request. On the first request only, it fills both drop-down lists and binds the
 * grid. BoundCompareGrid is the one place that loads data: it stores the sort in ViewState,
 * fetches a DataSet through UtilityReport and binds CompareGrid, whose RowDataBound handler writes
 * a radio button and preview links into each row. Sorting, paging and folder changes all rebind
 * through it, and GenerateButton_Click redirects to showreport.aspx using the value of the checked
 * radio button.
 */
#region Using statements...

using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Contact;
using Renmenex.Reports.UI;

using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using Microsoft.ReportingServices;
using Microsoft.ApplicationBlocks.Data;
#endregion

public partial class Newsletter_Overview : System.Web.UI.Page
{
    #region "member delcarations"

    /// <summary>
    /// Created in Page_Load from MaskLanguage before Labelling and InitList run, and every text
    /// lookup on the page goes through it.
    /// </summary>
    protected Renmenex.Labelling.Labelling CULabelling;
    /// <summary>
    /// The field has the same name as its type, so calls written as UtilityReport.GetDeliveryList
    /// go through this instance.
    /// </summary>
    private UtilityReport UtilityReport = new UtilityReport();
    /// <summary>
    /// The UI language id, left at 0 when reading the identity throws.
    /// </summary>
    protected int MaskLanguage;

    /// <summary>
    /// Holds the DataSet bound last; RowDataBound reads rows from it by their absolute position, so
    /// it is filled only on requests that call BoundCompareGrid.
    /// </summary>
    protected DataSet RSSource;
    protected string RubricID;
    protected string TemplateRubricID;
    protected string ObjID;
    /// <summary>
    /// Taken from the oid query value; it goes into both tab links, is parsed as Int32 in InitList
    /// and is the value of the first folder item.
    /// </summary>
    protected string CUObjID;
    /// <summary>
    /// The pager caption, set in Labelling and read in CompareGrid_RowCreated.
    /// </summary>
    protected string PageText;
    protected string PublicFolder;
    /// <summary>
    /// Index of the header cell that gets the sort CSS class. It is set from the first token of the
    /// clicked sort expression and is not kept across postbacks, so on other requests it is 2
    /// again.
    /// </summary>
    protected int sortIndex = 2;

    #endregion

    #region (private) Properties

    /// <summary>
    /// Kept in ViewState so that paging and folder changes reuse the last sort; it is
    /// "delivery_date" when nothing has been stored yet.
    /// </summary>
    private string SortExpression
    {
        get
        {
            object o = ViewState["NO_SortExpression_"];
            return (o == null ? "delivery_date" : o.ToString());
        }
        set
        {
            ViewState["NO_SortExpression_"] = value;
        }
    }

    /// <summary>
    /// Defaults to "DESC"; CompareGrid_Sorting flips it when the same field is clicked again.
    /// </summary>
    private string SortDirection
    {
        get
        {
            object o = ViewState["NO_SortDirection_"];
            return (o == null ? "DESC" : o.ToString());
        }
        set
        {
            ViewState["NO_SortDirection_"] = value;
        }
    }

    #endregion

    #region Protected Methods



    /// <summary>
    /// Texts and tab links are rebuilt on every request, but the lists and the grid are filled only
    /// on the first one; postbacks rely on ViewState to keep them and rebind only through the event
    /// handlers.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        MaskLanguage = 0;
        // If the identity lookup throws, MaskLanguage stays 0 and the texts are loaded for that
        // id.
        try
        {
            MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
        }
        catch
        { }

        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

        RubricID = Request.QueryString["rid"];
        TemplateRubricID = Request.QueryString["tid"];
        PublicFolder = Request.QueryString["pf"];
        CUObjID = Request.QueryString["oid"];

        Tab2.Attributes.Add("href", "newsletter_compare.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&pf=" + HttpUtility.UrlEncode(PublicFolder));
        Tab3.Attributes.Add("href", "newsletter_address.aspx?oid=" + HttpUtility.UrlEncode(CUObjID) + "&pf=" + HttpUtility.UrlEncode(PublicFolder));

        Labelling();

        if (!IsPostBack)
        {
            InitList();
            BoundCompareGrid(SortExpression, SortDirection);
        }
    }

    #region "protected methodes"

    #region "Labelling"

    /// <summary>
    /// Assigns the localized texts. The column headers are addressed as indexes 0 to 3, so the grid
    /// markup must declare at least four columns in that order. Page_Load calls this before any
    /// binding, so PageText is set before the pager row is created.
    /// </summary>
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
        PathLabel.InnerText = CULabelling.getString("ArchiveLabel");
        GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
        PageText = CULabelling.getString("PageLabel");

        CompareGrid.Columns[0].HeaderText = CULabelling.getString("NewsletterLabel");
        CompareGrid.Columns[1].HeaderText = CULabelling.getString("PreviewLabel");
        CompareGrid.Columns[2].HeaderText = CULabelling.getString("DeliveryLabel");
        CompareGrid.Columns[3].HeaderText = CULabelling.getString("SentLabel");

    }

    #endregion

    #region "Methodes"

    /// <summary>
    /// Builds the two lists once. The statistic items get the values "0", "1" and "2", which
    /// GenerateButton_Click switches on.
    /// </summary>
    private void InitList()
    {
        StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("OverviewLabel"));
        StatisticTypeDropDown.Items[0].Value = "0";
        StatisticTypeDropDown.Items[0].Selected = true;

        StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("OverviewLabel") + " %-" + CULabelling.getString("AddressTypeLabel"));
        StatisticTypeDropDown.Items[1].Value = "1";

        StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("DeliveryAddressLabel"));
        StatisticTypeDropDown.Items[2].Value = "2";

        // Convert.ToInt32 gives 0 for a null oid and throws for text that isn't numeric.
        Renmenex.ContentUpdate.Obj tmpObj = new Renmenex.ContentUpdate.Obj(Convert.ToInt32(CUObjID));

        // AppendDataBoundItems keeps the placeholder item when the rubrics are bound. Because its
        // value is CUObjID, the grid is loaded for the oid object until a folder is chosen.
        NLKatDropDownList.AppendDataBoundItems = true;
        NLKatDropDownList.Items.Add(new ListItem(CULabelling.getString("SelectFolderLabel"), CUObjID));
        NLKatDropDownList.DataSource = tmpObj.Rubrics.NaviRubrics;
        NLKatDropDownList.DataTextField = "ObjName";
        NLKatDropDownList.DataValueField = "id";
        NLKatDropDownList.DataBind();
    }

    #endregion

    #region GenerateButton_Click

    /// <summary>
    /// ShowReport is the name of the radio inputs written in RowDataBound, so the posted value is
    /// the obj_id of the checked row; if none is checked, nothing happens. Example: type "1" with
    /// row obj_id 512 gives showreport.aspx?report=nl_delivery_overview2&amp;obj_id=512.
    /// </summary>
    protected void GenerateButton_Click(object sender, EventArgs e)
    {
        if (Request.Form["ShowReport"] != null && Request.Form["ShowReport"].Length > 0)
        {
            string Url = "";
            // Any value other than "1" or "2", including "0", falls through to
            // nl_delivery_overview.
            switch (StatisticTypeDropDown.SelectedValue)
            {
                case "1":
                    Url = "nl_delivery_overview2";
                    break;
                case "2":
                    Url = "nl_delivery_address";
                    break;
                default:
                    Url = "nl_delivery_overview";
                    break;
            }

            string par = "?report=" + Url;
            par = par + "&obj_id=" + Request.Form["ShowReport"];

            Response.Redirect("showreport.aspx" + par);
        }
    }

    #region "Grid events"

    /// <summary>
    /// Stores the sort in ViewState first, so later paging and folder postbacks reuse it. It then
    /// loads the selected folder's deliveries with an order string such as "delivery_date DESC".
    /// </summary>
    private void BoundCompareGrid(string sortExp, string sortDir)
    {
        SortExpression = sortExp;
        SortDirection = sortDir;

        RSSource = UtilityReport.GetDeliveryList(NLKatDropDownList.SelectedValue, sortExp + " " + sortDir);
        // The page size is set before DataBind, because RowDataBound uses it to work out each
        // row's absolute index.
        int pageSize = GetPageSize(RSSource);
        CompareGrid.PageSize = pageSize;
        CompareGrid.DataSource = RSSource;
        CompareGrid.DataBind();
        CompareGrid.Visible = true;
    }

    /// <summary>
    /// A setting that parses to a positive number wins. Otherwise the page size is the row count of
    /// the loaded table, or 20 when there is no data. Example: with the setting missing and 35
    /// rows, the size is 35, so all rows fit on one page; with the setting at "10", it is 10.
    /// </summary>
    private int GetPageSize(DataSet source)
    {
        // Reading Tables[0] requires the DataSet to hold at least one table.
        int initPageSize = source == null || source.Tables[0].Rows.Count <= 0 ? 20 : RSSource.Tables[0].Rows.Count;

        int userPageSize = 0;
        // When TryParse fails, userPageSize is set to 0, which selects the fallback.
        int.TryParse(Renmenex.ContentUpdate.Utility.GetSettingValue("ContactActivityPaging"), out userPageSize);
        return userPageSize > 0 ? userPageSize : initPageSize;
    }

    /// <summary>
    /// The column sort expressions must read "&lt;cell index&gt; &lt;field&gt;", for example "2
    /// delivery_date"; without a space, Split(' ')[1] throws.
    /// </summary>
    protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
    {
        sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
        string sortExpression = e.SortExpression.Split(' ')[1];

        string direction = "ASC";

        // Clicking the stored field again flips the direction, and any other field starts at ASC.
        // Example: with delivery_date DESC stored, clicking "2 delivery_date" binds delivery_date
        // ASC.
        if (sortExpression.Equals(SortExpression))
        {
            direction = SortDirection == "DESC" ? "ASC" : "DESC";
        }

        BoundCompareGrid(sortExpression, direction);
    }

    /// <summary>
    /// The new page index is set before rebinding so the row offset in RowDataBound uses it.
    /// </summary>
    protected void CompareGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
        CompareGrid.PageIndex = e.NewPageIndex;
        BoundCompareGrid(SortExpression, SortDirection);
    }

    /// <summary>
    /// i is the row's absolute index in RSSource. Example: with page size 20, page index 2 and row
    /// 3 on the page, i is 43. This holds only while the grid pages the same DataSet rows in the
    /// same order.
    /// </summary>
    protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
        int i = e.Row.RowIndex + CompareGrid.PageSize * CompareGrid.PageIndex;

        // DataItemIndex is -1 for header, footer and pager rows, so only data rows are filled.
        if (e.Row.DataItemIndex > -1)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                string title = "";
                // Only the very first row overall is pre-checked, so later pages start with no
                // radio button checked.
                if (i == 0) { title = " checked=\"true\""; }

                SqlDataReader reader;
                string s = "";
                // Runs one parameterized query per row for this newsletter's delivery rows, using
                // fixed obj_type, test and status filters.
                SqlParameter[] paramDeliveryN = { new SqlParameter("@ni", RSSource.Tables[0].Rows[i]["obj_id"]) };
                string sqlDeliveryN = "SELECT newsletterdelivery_id, fk_language_id FROM NL_DELIVERY WHERE (newsletter_id = @ni) AND (obj_type = 23) AND (test = 1) AND (status > 2)";
                reader = SqlHelper.ExecuteReader(Renmenex.Contact.DB.Connection, CommandType.Text, sqlDeliveryN, paramDeliveryN);
                string URL = UtilityReport.GetNewsletterPublicURL(RSSource.Tables[0].Rows[i]["obj_id"].ToString());
                while (reader.Read())
                {
                    // Adds one link per returned delivery, pointing to cp.aspx under the
                    // newsletter's public URL with the language and delivery ids; the icon file
                    // name also carries the language id.
                    s = s + "<a href=\"" + URL + "/cp.aspx?ln=" + reader["fk_language_id"] + "&ni=" + reader["newsletterdelivery_id"] + "\" target=\"_new\"><img src=\"../img/class/class23-L" + reader["fk_language_id"] + ".gif\" border=\"0\" /></a>";
                }
                reader.Close();

                // The radio value is the row's obj_id and its name is ShowReport, which
                // GenerateButton_Click reads. The title is HTML-encoded before it is put into the
                // cell.
                e.Row.Cells[0].Text = "<input id=\"NLID" + i + "\" type=\"radio\" name=\"ShowReport\" class=\"checkbox\" value=\"" + RSSource.Tables[0].Rows[i]["obj_id"] + "\"" + title + " /> " + HttpUtility.HtmlEncode(Convert.ToString(RSSource.Tables[0].Rows[i]["newsletter_title"]));
                e.Row.Cells[1].Text = s;
                // If delivery_date can't be converted, for example when it is DBNull, the
                // exception is swallowed and the cell keeps its bound text.
                try
                {
                    e.Row.Cells[2].Text = Convert.ToDateTime(RSSource.Tables[0].Rows[i]["delivery_date"]).ToShortDateString();
                }
                catch
                { }
            }
        }
    }

    /// <summary>
    /// Puts the page caption in front of the pager links. It gives the header cell at sortIndex the
    /// CSS class "ASC" or "DESC", so sortIndex must be a valid cell index.
    /// </summary>
    protected void CompareGrid_RowCreated(object sender, GridViewRowEventArgs e)
    {
        if (e.Row.RowType == DataControlRowType.Pager)
            e.Row.Cells[0].Controls.AddAt(0, new Label { Text = PageText, CssClass = "GridPagerText" });
        if (e.Row.RowType == DataControlRowType.Header)
        {
            if (string.Empty != this.SortDirection)
            {
                // set CSS class to used column sorting
                e.Row.Cells[sortIndex].CssClass = this.SortDirection;
            }
        }
    }


    #endregion
    #endregion

    #endregion

    #endregion
    /// <summary>
    /// Rebinds with the stored sort for the newly selected folder; the current PageIndex is left
    /// unchanged.
    /// </summary>
    protected void NLKatDropDownList_SelectedIndexChanged(object sender, EventArgs e)
    {
        BoundCompareGrid(SortExpression, SortDirection);
    }
}
