/*
 * Lists the newsletter deliveries of a chosen folder in a sortable, pageable grid with one
 * checkbox per newsletter, then sends up to four checked newsletter ids to the nl_compare_overview
 * report. Checked rows survive paging and sorting through the session dictionary "CheckedNL". Its
 * keys are the checkbox names, "nl" plus the absolute row index, and its values are object ids.
 * SaveSelectedRows copies the current page's posted checkboxes into it before any rebind,
 * RemapSelectedRows rekeys it after a sort moves rows, and CompareGrid_RowDataBound reads it back
 * to re-tick the boxes. The sort field and direction are kept in view state, and each data row
 * runs its own database query to build preview links.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using Renmenex.Contact;

namespace Renmenex.Reports.UI.tool.Reports
{
  /// <summary>
  /// Zusammenfassung für Newsletter_Compare.
  /// </summary>
  public class Newsletter_Compare : System.Web.UI.Page
  {
    protected Renmenex.Labelling.Labelling CULabelling;
    protected int MaskLanguage;

    /// <summary>
    /// Delivery list from the latest bind. The row handlers index its first table by absolute row
    /// index, so BoundCompareGrid must fill it in the same request before the grid binds.
    /// </summary>
    protected System.Data.DataSet RSSource;
    protected string CUObjID;
    protected string PageText;
    protected string PublicFolder;

    protected HtmlHead Head1;
    protected HtmlForm Form1;
    protected HtmlGenericControl TitleLabel;
    protected HtmlAnchor Tab1;
    protected HtmlTableCell Tab2;
    protected HtmlAnchor Tab3;
    protected HtmlGenericControl TitlePartLabel;
    protected Literal MessageLiteral;
    protected HtmlGenericControl StatisicRow;
    protected HtmlGenericControl StatisticLabel;
    protected RadioButtonList SelectRadioButtonList;
    protected Button GenerateButton;
    protected HtmlGenericControl PathLabel;
    protected DropDownList NLKatDropDownList;
    protected GridView CompareGrid;
    protected HtmlGenericControl ContainerInfoPanel;

   
    UtilityReport UtilityReport = new UtilityReport();

    /// <summary>
    /// Copy of the session selection, read by the row handler and the generate button.
    /// </summary>
    protected Dictionary<string, string> CheckedObjID = new Dictionary<string, string>();

    /// <summary>
    /// Index of the header cell that receives the sort direction as its CSS class. It is not stored
    /// in view state, so it is 2 on every request except during a sort event.
    /// </summary>
    protected int sortIndex = 2;


    /// <summary>
    /// Defaults to delivery_date, and SortDirection defaults to DESC, so the first bind lists
    /// deliveries descending by delivery date.
    /// </summary>
    private string SortExpression
    {
      get
      {
        object obj = ViewState["NC_SortExpression_"];
        return ((obj == null) ? "delivery_date" : obj.ToString());
      }
      set { ViewState["NC_SortExpression_"] = value; }
    }

    private string SortDirection
    {
      get
      {
        object obj = ViewState["NC_SortDirection_"];
        return ((obj == null) ? "DESC" : obj.ToString());

      }
      set { ViewState["NC_SortDirection_"] = value; }
    }


    protected void Page_Load(object sender, System.EventArgs e)
    {
      MaskLanguage = 0;

      try
      {
        MaskLanguage = ContentUpdate.Identity.UILanguageId;
      }
      catch { }

      CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

      // A missing oid converts to 0 in InitList, while a non-numeric oid makes Convert.ToInt32
      // throw a FormatException.
      PublicFolder = Request.QueryString["pf"];
      CUObjID = Request.QueryString["oid"];
      Tab1.Attributes.Add("href", "newsletter_overview.aspx?oid=" + CUObjID + "&pf=" + PublicFolder);
      Tab3.Attributes.Add("href", "newsletter_address.aspx?oid=" + CUObjID + "&pf=" + PublicFolder);

      // Labelling runs on every request, so the grid header texts are in place before any postback
      // rebind.
      Labelling();
      if (!IsPostBack)
      {
        // InitList must run first because the grid is loaded for the dropdown's selected value.
        InitList();
        BoundCompareGrid(SortExpression, SortDirection);
      }
    }

    #region Labelling
    private void Labelling()
    {
      Page.Title = CULabelling.getString("RenmenexReportLabel");
      ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
      TitleLabel.InnerText = CULabelling.getString("StatisticsLabel") + " - " + CULabelling.getString("NewsletterLabel");
      Tab1.InnerText = CULabelling.getString("OverviewLabel");
      Tab2.InnerText = CULabelling.getString("CompareLabel");
      Tab3.InnerText = CULabelling.getString("AddressDataLabel");
      TitlePartLabel.InnerText = CULabelling.getString("NewsletterLabel");
      MessageLiteral.Text = CULabelling.getString("CompareNewsletterMessage");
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
    private void InitList()
    {
      StatisicRow.Visible = false;

      Renmenex.ContentUpdate.Obj obj = new Renmenex.ContentUpdate.Obj(Convert.ToInt32(CUObjID));
      NLKatDropDownList.DataSource = obj.Rubrics.NaviRubrics;
      NLKatDropDownList.DataTextField = "ObjName";
      NLKatDropDownList.DataValueField = "id";
      NLKatDropDownList.DataBind();
      // Inserted at index 0 after binding, so it becomes the default selection, with the oid from
      // the query string as its value.
      NLKatDropDownList.Items.Insert(0, new ListItem(CULabelling.getString("SelectFolderLabel"), CUObjID));

    }

    private void BoundCompareGrid(string sortExpression, string sortDirection)
    {
      // The sort is stored before loading, so the next sort event compares and toggles against it.
      // The combined sort string reads like "delivery_date DESC".
      SortExpression = sortExpression;
      SortDirection = sortDirection;

      RSSource = UtilityReport.GetDeliveryList(NLKatDropDownList.SelectedValue, sortExpression + " " + sortDirection);
      int PageSize = GetPageSize(RSSource);
      CompareGrid.PageSize = PageSize;
      CompareGrid.DataSource = RSSource;
      CompareGrid.DataBind();
      CompareGrid.Visible = true;
    }

    /// <summary>
    /// A positive ContactActivityPaging setting wins. Otherwise the page size equals the row count,
    /// so all rows fit on one page, or 20 when the list is empty. For example, with no setting and
    /// 57 rows the page size is 57. A failed parse leaves count at 0.
    /// </summary>
    private int GetPageSize(System.Data.DataSet source)
    {
      int count;
      int pageSize = (source == null || source.Tables[0].Rows.Count <= 0) ? 20 : RSSource.Tables[0].Rows.Count;
      int.TryParse(Renmenex.ContentUpdate.Utility.GetSettingValue("ContactActivityPaging"), out count);
      return (count > 0) ? count : pageSize;
    }

    protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
    {
      // The grid's sort expressions are expected as "index field", for example "2 delivery_date".
      // The first part selects the header cell and the second part the field. The locals shadow
      // the properties, so "this." refers to the stored values.
      sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
      string SortExpression = e.SortExpression.Split(' ')[1];
      string SortDirection = "ASC"; ;
      // Clicking the stored field again flips its direction; a new field starts ascending.
      if (SortExpression.Equals(this.SortExpression, StringComparison.OrdinalIgnoreCase))
      {
        SortDirection = this.SortDirection == "DESC" ? "ASC" : "DESC";
      }

      // The order matters. Selections are saved under the old row positions, the grid is rebound
      // in the new order, the keys are moved to the new positions, and the grid is bound again so
      // the row handler sees the remapped keys.
      SaveSelectedRows();
      BoundCompareGrid(SortExpression, SortDirection);
      RemapSelectedRows();
      CompareGrid.DataBind();
    }

    private void RemapSelectedRows()
    {
      Dictionary<string, string> old = Session["CheckedNL"] as Dictionary<string, string>;
      if (old == null || RSSource == null)
        return;
      List<string> ids = new List<string>();
      Dictionary<string, string> remapped = new Dictionary<string, string>();
      // Each selected id found in the new order is keyed by its new index. For example, id 42
      // sorted from row 0 to row 5 moves from "nl0" to "nl5".
      for (int i = 0; i < RSSource.Tables[0].Rows.Count; i++)
      {
        string id = RSSource.Tables[0].Rows[i]["obj_id"].ToString();
        ids.Add(id);
        if (old.ContainsValue(id))
          remapped["nl" + i] = id;
      }
      // Selected ids missing from the new list keep their old key unless a remapped entry already
      // holds that key.
      foreach (KeyValuePair<string, string> kvp in old)
        if (!ids.Contains(kvp.Value) && !remapped.ContainsKey(kvp.Key))
          remapped[kvp.Key] = kvp.Value;
      Session["CheckedNL"] = remapped;
    }


    protected void CompareGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
      // Saving runs before PageIndex changes, so the names are computed for the page the user just
      // left.
      SaveSelectedRows();
      CompareGrid.PageIndex = e.NewPageIndex;
      BoundCompareGrid(SortExpression, SortDirection);
    }

    protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
      if (Session["CheckedNL"] != null)
        CheckedObjID = (Dictionary<string, string>)Session["CheckedNL"];


      // Absolute row index. With page size 20, page index 2 and row 3 it is 43. The grid is bound
      // to the whole data set, so this index addresses RSSource directly.
      int row = e.Row.RowIndex + CompareGrid.PageSize * CompareGrid.PageIndex;
      if (e.Row.DataItemIndex > -1)
      {
        if (e.Row.RowType == DataControlRowType.DataRow)
        {
          string AllreadySelected = "";
          if (CheckedObjID.ContainsKey("nl" + row))
            AllreadySelected = " checked=\"true\"";

          SqlDataReader d;
          String DelLinks = "";
          SqlParameter[] Parameters = new SqlParameter[1];
          // One query per data row lists this newsletter's NL_DELIVERY rows matching the fixed
          // obj_type, test and status filters. Each result becomes a preview link carrying the
          // language id and delivery id, shown with a per-language icon.
          Parameters[0] = new SqlParameter("@ni", (RSSource.Tables[0]).Rows[row]["obj_id"]);
          string SqlStr = @"SELECT newsletterdelivery_id, fk_language_id FROM NL_DELIVERY WHERE (newsletter_id = @ni) AND (obj_type = 23) AND (test = 1) AND (status > 2)";
          d = SqlHelper.ExecuteReader(Contact.DB.Connection, System.Data.CommandType.Text, SqlStr, Parameters);
          string nlUrl = UtilityReport.GetNewsletterPublicURL((RSSource.Tables[0]).Rows[row]["obj_id"].ToString());
          while (d.Read())
          {
            DelLinks = DelLinks
              + "<a href=\"" +  nlUrl + "/cp.aspx?ln=" + d["fk_language_id"] + "&ni=" + d["newsletterdelivery_id"].ToString()
              + "\" target=\"_new\"><img src=\"../img/class/class23-L" + d["fk_language_id"]
              + ".gif\" border=\"0\" /></a>";
          }
          d.Close();

          // The checkbox name uses the same "nl" plus absolute index scheme as SaveSelectedRows,
          // and its value is the obj_id. The title is HTML-encoded.
          e.Row.Cells[0].Text = "<input id=\"NLID" + row + "\" type=\"checkbox\" name=\"nl" + row +"\" class=\"checkbox\" value=\"" + (RSSource.Tables[0]).Rows[row]["obj_id"].ToString()
              + "\"" + AllreadySelected + " /> " + HttpUtility.HtmlEncode((RSSource.Tables[0]).Rows[row]["newsletter_title"].ToString());
          e.Row.Cells[1].Text = DelLinks;
          // If the date cannot be converted, the cell keeps its bound text.
          try
          {
            e.Row.Cells[2].Text = Convert.ToDateTime((RSSource.Tables[0]).Rows[row]["delivery_date"]).ToShortDateString();
          }
          catch { }
        }
      }
    }

    protected void CompareGrid_RowCreated(object sender, GridViewRowEventArgs e)
    {
      // Pager rows get the page caption as the first control.
      if (e.Row.RowType == DataControlRowType.Pager)
        e.Row.Cells[0].Controls.AddAt(0, new Label { Text = PageText, CssClass = "GridPagerText" });
      if (e.Row.RowType == DataControlRowType.Header)
      {
        if (string.Empty != this.SortDirection)
        {
          // The header cell at sortIndex gets the current direction, "ASC" or "DESC", as its CSS
          // class.
          e.Row.Cells[sortIndex].CssClass = this.SortDirection;
        }
      }
    }

    protected void SaveSelectedRows()
    {
      string CurCheckBoxName;
      Dictionary<string, string> MaskCheckedObjID = new Dictionary<string, string>();

      if (Session["CheckedNL"] != null)
        MaskCheckedObjID = (Dictionary<string, string>)Session["CheckedNL"];
      
      // Only the rows of the current page are checked. A posted box is added if its name is
      // missing, and an existing entry is kept unchanged. A box not posted is removed. Entries for
      // other pages are left alone.
      for ( int i = 0; i < CompareGrid.Rows.Count; i++)
      {
        CurCheckBoxName = "nl" + Convert.ToString(CompareGrid.PageSize * CompareGrid.PageIndex + i);
        if (Request.Form[CurCheckBoxName] != null)
        {
          if (!MaskCheckedObjID.ContainsKey(CurCheckBoxName))
            MaskCheckedObjID.Add(CurCheckBoxName, Request.Form[CurCheckBoxName].ToString());
        }
        else
          MaskCheckedObjID.Remove(CurCheckBoxName);
      }

      Session["CheckedNL"] = MaskCheckedObjID;


    }

    protected void GenerateButton_Click(object sender, System.EventArgs e)
    {
      SaveSelectedRows();

      CheckedObjID = (Dictionary<string, string>)Session["CheckedNL"];

      // Entries are taken in the dictionary's enumeration order. j counts from 1, and the loop
      // stops when j reaches 5, so at most four ids are sent. Each value goes through
      // Convert.ToInt32, which throws on non-numeric text.
      int j = 1;
      string NLlist = "";
      foreach (KeyValuePair<string, string> kvp in CheckedObjID)
      {
        NLlist = NLlist + "&obj_id" + j + "=" + Convert.ToInt32(kvp.Value);

        j++;
        if (j >= 5)
        {
          break;
        }
      }

      // Unused slots up to obj_id4 are filled with 0. For example, two selections give obj_id1 and
      // obj_id2 ids, then obj_id3=0 and obj_id4=0.
      for (int i = j; i < 5; i++)
        NLlist = NLlist + "&obj_id" + i + "=0";

      if (j > 0)
        Response.Redirect("showreport.aspx?report=nl_compare_overview" + NLlist);

    }
    protected void NLKatDropDownList_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      // Switching folders reloads the grid with the stored sort; the session selection is not
      // cleared.
      BoundCompareGrid(SortExpression, SortDirection);
    }



  }
}
