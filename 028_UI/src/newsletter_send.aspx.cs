/*
 * Lists sent newsletter deliveries in a grid that can be sorted and paged, filtered by a category
 * list, and redirects to a volume report with an optional date range. Page_Load reads the query
 * string and sets the texts on every request. On the first request it fills the category list from
 * a direct SQL query and binds the grid. The sort state lives in fields with defaults, and
 * BoundCompareGrid copies it to ViewState. Postbacks that don't pick a new sort call RestoreSort
 * before rebinding, so the defaults don't replace the stored sort.
 */
#region Using statements...

using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using Renmenex.Contact;
using Renmenex.Reports.UI;

using Renmenex.ContentUpdate;
using Microsoft.ReportingServices;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Labelling;
#endregion

public partial class Newsletter_Send : System.Web.UI.Page
{
    #region "member delcarations"

    protected Renmenex.Labelling.Labelling CULabelling;
    private UtilityReport UtilityReport = new UtilityReport();
    protected int MaskLanguage;

    protected DataSet RSSource;

    protected string RubricID;
    protected string TemplateRubricID;
    protected string ObjID;
    protected string CUObjID;
    protected string PageText;
    protected string PublicFolder;
    protected string WebID;
    /// <summary>
    /// These defaults apply on every new request until RestoreSort or CompareGrid_Sorting replaces
    /// them.
    /// </summary>
    protected int sortIndex = 2;
    protected string sortExpression = "delivery_date";
    /// <summary>
    /// Lowercase here, while CompareGrid_Sorting compares with "DESC". Example: with "desc" stored,
    /// clicking the same field binds "DESC" rather than "ASC".
    /// </summary>
    protected string sortDirection = "desc";

    #endregion

    protected void Page_Load(object sender, EventArgs e)
    {
        MaskLanguage = 0;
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
        WebID = Request.QueryString["WebID"];

        // Runs on every request; the list and the grid are filled only on the first one and are
        // kept through ViewState afterwards.
        Labelling();

        if (!IsPostBack)
        {
            InitList();
            BoundCompareGrid();
        }
    }

    #region "protected methodes"

    #region "Labelling"

    private void Labelling()
    {
        this.Page.Title = CULabelling.getString("RenmenexReportLabel");
        ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
        TitleLabel.InnerText = CULabelling.getString("StatisticsLabel") + " - " + CULabelling.getString("NewsletterLabel");
        Tab4.InnerText = CULabelling.getString("DeliveryLabel");
        TitlePartLabel.InnerText = CULabelling.getString("NewsletterLabel");
        PathLabel.InnerText = CULabelling.getString("OutboxLabel");
        GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
        PageText = CULabelling.getString("PageLabel");
        DateToLb.InnerText = CULabelling.getString("DateToLabel");
        DateFromLb.InnerText = CULabelling.getString("DateFromLabel");

        CompareGrid.Columns[0].HeaderText = CULabelling.getString("NewsletterLabel");
        CompareGrid.Columns[1].HeaderText = CULabelling.getString("PreviewLabel");
        CompareGrid.Columns[2].HeaderText = CULabelling.getString("DeliveryLabel");
        CompareGrid.Columns[3].HeaderText = CULabelling.getString("SentLabel");


    }

    #endregion

    #region "Methodes"

    /// <summary>
    /// Loads the categories as children of a fixed parent with a fixed class and property field.
    /// The value text is shown and obj_id is the item value.
    /// </summary>
    private void InitList()
    {
        // 97 DBID
        string sql = "SELECT OBJ.obj_id, OBJ_PROP_VALUE.value, OBJ.obj_class_id\r\n                       FROM OBJ INNER JOIN OBJ_RELATIONS ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id\r\n\t\t                        INNER JOIN OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id\r\n                       WHERE OBJ_RELATIONS.parent_obj_id = 97 AND obj_class_id = 22 AND (OBJ_PROP_VALUE.obj_prop_field_id = 0)";

        System.Data.SqlClient.SqlDataAdapter SAHierarchy = new SqlDataAdapter(sql, Renmenex.Contact.DB.Connection);

        DataSet DS = new DataSet();
        SAHierarchy.Fill(DS);

        NLKatDropDownList.AppendDataBoundItems = true;
        // The "All" item has value "0", which GenerateButton_Click treats as no category.
        NLKatDropDownList.Items.Add(new ListItem(CULabelling.getString("AllLabel"), "0"));
        NLKatDropDownList.DataSource = DS;
        NLKatDropDownList.DataTextField = "value";
        NLKatDropDownList.DataValueField = "obj_id";
        NLKatDropDownList.DataBind();
    }

    #endregion

    #region GenerateButton_Click

    /// <summary>
    /// Both branches build the same URL except for archiv_id: 1 for a real category (value not 0
    /// and not the first item), 0 otherwise. Convert.ToInt32 throws if the value isn't numeric.
    /// Example: category 140 with both boxes unchecked gives
    /// showreport.aspx?report=nl_delivery_volume&amp;obj_id=140&amp;archiv_id=1&amp;from=0&amp;to=0.
    /// </summary>
    protected void GenerateButton_Click(object sender, EventArgs e)
    {
        if (NLKatDropDownList.SelectedValue != null && NLKatDropDownList.SelectedValue.Length > 0)
        {
            if (Convert.ToInt32(NLKatDropDownList.SelectedValue) != 0 && NLKatDropDownList.SelectedIndex != 0)
            {
                string Url = "nl_delivery_volume";
                string par = "?report=" + Url;
                par = par + "&obj_id=" + NLKatDropDownList.SelectedValue;
                par = par + "&archiv_id=1";
                // An unchecked box sends 0 in place of a date.
                if (FromCheckBox.Checked && DateFromTxtBox.Text != null)
                {
                    par = par + "&from=" + DateFromTxtBox.Text;
                }
                else { par = par + "&from=0"; }

                if (ToCheckBox.Checked && DateToTxtBox.Text != null)
                {
                    par = par + "&to=" + DateToTxtBox.Text;
                }
                else { par = par + "&to=0"; }
                Response.Redirect("showreport.aspx" + par);
            }
            else
            {
                string Url = "nl_delivery_volume";
                string par = "?report=" + Url;
                par = par + "&obj_id=" + NLKatDropDownList.SelectedValue;
                par = par + "&archiv_id=0";
                if (FromCheckBox.Checked && DateFromTxtBox.Text != null)
                {
                    par = par + "&from=" + DateFromTxtBox.Text;
                }
                else { par = par + "&from=0"; }

                if (ToCheckBox.Checked && DateToTxtBox.Text != null)
                {
                    par = par + "&to=" + DateToTxtBox.Text;
                }
                else { par = par + "&to=0"; }

                Response.Redirect("showreport.aspx" + par);
            }
        }
    }

    #region "Grid events"

    /// <summary>
    /// Writes the current fields to ViewState before loading, so the next postback's RestoreSort or
    /// Sorting sees the sort that was just shown. The page size is fixed at 20, which the index
    /// math in RowDataBound relies on.
    /// </summary>
    private void BoundCompareGrid()
    {
        this.ViewState["_sortExpression_"] = sortExpression;
        this.ViewState["_sortDirection_"] = sortDirection;
        this.ViewState["_sortIndex_"] = sortIndex;


        CompareGrid.PageSize = 20;

        RSSource = UtilityReport.GetDeliveryListSend(NLKatDropDownList.SelectedValue, sortExpression + " " + sortDirection);
        CompareGrid.DataSource = RSSource;
        CompareGrid.DataBind();
        CompareGrid.Visible = true;
    }

    /// <summary>
    /// Expression and direction are restored only together, and the index on its own. Anything
    /// missing keeps the field default.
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
            sortIndex = Convert.ToInt32(this.ViewState["_sortIndex_"]);
        }
    }

    /// <summary>
    /// The first token is the header cell index and the second is the field, for example "2
    /// delivery_date". Comparing with ViewState requires BoundCompareGrid to have run on an earlier
    /// request.
    /// </summary>
    protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
    {
        sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
        sortExpression = e.SortExpression.Split(' ')[1];

        if (e.SortExpression != string.Empty)
        {
            // A field other than the stored one keeps sortDirection at its default "desc", because
            // the direction is not restored here.
            if (sortExpression == this.ViewState["_sortExpression_"].ToString())
            {
                sortDirection = this.ViewState["_sortDirection_"].ToString() == "DESC" ? "ASC" : "DESC";
            }
        }

        BoundCompareGrid();
    }

    /// <summary>
    /// Sets the page index, restores the stored sort and then rebinds, so paging keeps the order
    /// that was last shown.
    /// </summary>
    protected void CompareGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
        CompareGrid.PageIndex = e.NewPageIndex;
        RestoreSort();
        BoundCompareGrid();
    }

    protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
        // Absolute index into RSSource. Example: with page size 20, page index 1 and row 5, i is
        // 25.
        int i = e.Row.RowIndex + CompareGrid.PageSize * CompareGrid.PageIndex;

        if (e.Row.DataItemIndex > -1)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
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
                    // Placeholder {1} is used twice, so the link's ln value and the icon file name
                    // both carry the language id.
                    s += String.Format("<a href=\"{0}/cp.aspx?ln={1}&ni={2}\" target=\"_new\"><img src=\"../img/class/class23-L{1}.gif\" border=\"0\" /></a>", URL, reader["fk_language_id"], reader["newsletterdelivery_id"].ToString());
                }
                reader.Close();

                // Cell 0 holds only the HTML-encoded title; unlike the archive page, there is no
                // radio button here.
                e.Row.Cells[0].Text = HttpUtility.HtmlEncode(RSSource.Tables[0].Rows[i]["newsletter_title"].ToString());
                e.Row.Cells[1].Text = s;
                // A delivery_date that can't be converted leaves the cell as bound.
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
    /// The header cell at sortIndex gets the current sortDirection as its CSS class, which is
    /// lowercase "desc" while the default is in use.
    /// </summary>
    protected void CompareGrid_RowCreated(object sender, GridViewRowEventArgs e)
    {
        if (e.Row.RowType == DataControlRowType.Pager)
            e.Row.Cells[0].Controls.AddAt(0, new Label { Text = PageText, CssClass = "GridPagerText" });
        if (e.Row.RowType == DataControlRowType.Header)
        {
            if (string.Empty != this.sortExpression)
            {
                // set CSS class to used column sorting
                e.Row.Cells[sortIndex].CssClass = this.sortDirection;
            }
        }
    }

    #endregion
    #endregion

    #endregion
    /// <summary>
    /// Restores the stored sort before rebinding for the new category, so changing the filter keeps
    /// the order.
    /// </summary>
    protected void NLKatDropDownList_SelectedIndexChanged(object sender, EventArgs e)
    {
        RestoreSort();
        BoundCompareGrid();
    }
    
}
