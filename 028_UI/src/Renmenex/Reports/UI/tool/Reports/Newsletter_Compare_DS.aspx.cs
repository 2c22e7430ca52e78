/*
 * Lists a folder's newsletter deliveries in a sortable, paged grid with checkboxes and lets the
 * user pick up to four to compare. It then redirects to showreport.aspx with the
 * nl_compare_overview report and obj_id1 to obj_id4. Because paging and sorting rebind the grid,
 * checked rows live in Session["CheckedNL"] as a dictionary keyed "nl" plus the absolute row
 * index, with the object ID as value. SaveSelectedRows has to run before any rebind so the current
 * page's posted checkboxes are captured. Sort state travels between requests in ViewState.
 * RowDataBound rewrites cells as raw HTML and runs one query per row to build preview links.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Resources;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Xml.Serialization;
using System.Data.SqlClient;
using Microsoft.Reporting.WebForms;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;


namespace Renmenex.Reports.UI.tool.Reports
{
  public class Newsletter_Compare_DS : System.Web.UI.Page
  {
    protected Renmenex.Labelling.Labelling CULabelling ;
    protected int MaskLanguage ;
    private UtilityReport UtilityReport = new UtilityReport() ;

    protected DataSet RSSource ;
       
    /// <summary>
    /// Keys are "nl" plus the absolute row index and values are newsletter object IDs, matching the
    /// checkbox names written in CompareGrid_RowDataBound.
    /// </summary>
    protected Dictionary<string, string> CheckedObjID = new Dictionary<string, string>() ;
    protected string CUObjID ;
    protected string PageText ;
    protected string PublicFolder ;
    /// <summary>
    /// These defaults sort by delivery_date descending and mark header cell 2 with the sort CSS
    /// class.
    /// </summary>
    protected int sortIndex = 2 ;
    protected string sortExpression = "delivery_date" ;
    protected string sortDirection = "desc" ;
        
    protected System.Web.UI.HtmlControls.HtmlHead Head1;
    protected System.Web.UI.HtmlControls.HtmlForm Form1;

    protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel ;
    protected System.Web.UI.HtmlControls.HtmlAnchor Tab1 ;
    protected System.Web.UI.HtmlControls.HtmlTableCell Tab2 ;
    protected System.Web.UI.HtmlControls.HtmlAnchor Tab3 ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel ;
    protected System.Web.UI.WebControls.Literal MessageLiteral ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl StatisicRow ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl StatisticLabel ;

    protected System.Web.UI.WebControls.RadioButtonList SelectRadioButtonList ;
    protected System.Web.UI.WebControls.Button GenerateButton ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl PathLabel ;
    protected System.Web.UI.WebControls.DropDownList NLKatDropDownList ;

    protected System.Web.UI.WebControls.GridView CompareGrid ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;


    protected void Page_Load(object sender, System.EventArgs e)
    {
      MaskLanguage = 0 ;
      try
      {
        MaskLanguage = Identity.UILanguageId ;
      }
      catch
      {
      } 

      CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage) ;
      PublicFolder = Request.QueryString["pf"] ;
      CUObjID = Request.QueryString["oid"] ;
      // The oid and pf query values are passed through unchanged to the sibling tab pages.
      Tab1.Attributes.Add("href", "newsletter_overview_ds.aspx?oid=" + CUObjID + "&pf=" + PublicFolder) ;
      Tab3.Attributes.Add("href", "newsletter_address_ds.aspx?oid=" + CUObjID + "&pf=" + PublicFolder) ;

      this.Labelling() ;
      if (!IsPostBack)
      {
        InitList() ;
        BoundCompareGrid() ;
      }
    }

    private void Labelling()
    {

      this.Page.Title = CULabelling.getString("RenmenexReportLabel") ;
      ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
          
      TitleLabel.InnerText = CULabelling.getString("StatisticsLabel") + " - " + CULabelling.getString("NewsletterLabel") ;
      Tab1.InnerText = CULabelling.getString("OverviewLabel") ;
  

      Tab2.InnerText = CULabelling.getString("CompareLabel") ;


      Tab3.InnerText = CULabelling.getString("AddressDataLabel") ;

      TitlePartLabel.InnerText = CULabelling.getString("NewsletterLabel") ;
      MessageLiteral.Text = CULabelling.getString("CompareNewsletterMessage") ;
      StatisticLabel.InnerText = CULabelling.getString("StatisticsLabel") ;
      PathLabel.InnerText = CULabelling.getString("ArchiveLabel") ;

      GenerateButton.Text = CULabelling.getString("BuildStatisticsButton") ;
      PageText = CULabelling.getString("PageLabel") ;

      CompareGrid.Columns[0].HeaderText = CULabelling.getString("NewsletterLabel") ;
      CompareGrid.Columns[1].HeaderText = CULabelling.getString("PreviewLabel") ;
      CompareGrid.Columns[2].HeaderText = CULabelling.getString("DeliveryLabel") ;
      CompareGrid.Columns[3].HeaderText = CULabelling.getString("SentLabel") ;

    }

    private void InitList()
    {
      StatisicRow.Visible = false ;

      // A non-numeric oid makes Convert.ToInt32 throw a FormatException here.
      Renmenex.ContentUpdate.Obj FOrd = new Renmenex.ContentUpdate.Obj(Convert.ToInt32(CUObjID)) ;

      NLKatDropDownList.DataSource = FOrd.Rubrics.NaviRubrics ;
      NLKatDropDownList.DataTextField = "ObjName" ;
      NLKatDropDownList.DataValueField = "id" ;
      NLKatDropDownList.DataBind() ;
      // The first entry's value is the current object ID itself, so before a folder is chosen the
      // grid lists deliveries for CUObjID.
      NLKatDropDownList.Items.Insert(0, new ListItem(CULabelling.getString("SelectFolderLabel"), CUObjID)) ;
    }

    private void BoundCompareGrid()
    {
      // Saves the sort used for this bind so the next sort or page event can toggle or restore it.
      this.ViewState["_sortExpression_"] = sortExpression ;
      this.ViewState["_sortDirection_"] = sortDirection ;
      this.ViewState["_sortIndex_"] = sortIndex ;

      // 20 must stay equal to the page size hard-coded in SaveSelectedRows, or the saved row keys
      // stop matching the rendered ones.
      CompareGrid.PageSize = 20 ;
      // The full result set is loaded and the grid pages over it; the order string is, for
      // example, "delivery_date desc".
      RSSource = UtilityReport.GetDeliveryList(NLKatDropDownList.SelectedValue, sortExpression + " " + sortDirection) ;
      CompareGrid.DataSource = RSSource ;
      CompareGrid.DataBind() ;
      CompareGrid.Visible = true ;
    }

    protected void CompareGrid_Sorting(object sender, GridViewSortEventArgs e)
    {
      SaveSelectedRows() ;
      // The sort expression carries a column index, then a field, separated by a space; "2
      // delivery_date" gives sortIndex 2 and sortExpression delivery_date.
      sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]) ;
      sortExpression = e.SortExpression.Split(' ')[1] ;
      if (e.SortExpression != string.Empty)
      {
        // Field values reset each request, so sorting on the same field as last time flips the
        // saved direction, and a new field starts at "desc".
        if (sortExpression == this.ViewState["_sortExpression_"].ToString())
        {
          sortDirection = string.Equals(this.ViewState["_sortDirection_"].ToString(), "DESC", StringComparison.OrdinalIgnoreCase) ? "ASC" : "DESC" ;
        }
      }
         
      BoundCompareGrid();
      // After re-sorting, rows change positions, so the session keys are moved to the new row
      // indexes and the grid is bound again to render the correct checkmarks.
      RemapSelectedRows() ;
      CompareGrid.DataBind() ;
    }

    private void RemapSelectedRows()
    {
      if (Session["CheckedNL"] == null) return ;
      Dictionary<string, string> previous = (Dictionary<string, string>)Session["CheckedNL"] ;
      Dictionary<string, string> remapped = new Dictionary<string, string>() ;
      // For example, object 57 checked as "nl0" that now sits in row 5 gets the key "nl5".
      for (int r = 0 ; r < RSSource.Tables[0].Rows.Count ; r++)
      {
        string id = RSSource.Tables[0].Rows[r]["obj_id"].ToString() ;
        if (previous.ContainsValue(id)) remapped["nl" + r] = id ;
      }
      // Entries whose object is no longer in the result are kept under their old key unless that
      // key is now taken.
      foreach (KeyValuePair<string, string> entry in previous)
        if (!remapped.ContainsValue(entry.Value) && !remapped.ContainsKey(entry.Key)) remapped[entry.Key] = entry.Value ;
      Session["CheckedNL"] = remapped ;
    }

    private void RestoreSort()
    {
      // Nothing has been saved before the first bind, so the field defaults stay in place.
      if (this.ViewState["_sortExpression_"] == null) return ;
      sortExpression = this.ViewState["_sortExpression_"].ToString() ;
      sortDirection = this.ViewState["_sortDirection_"].ToString() ;
      if (this.ViewState["_sortIndex_"] != null) sortIndex = (int)this.ViewState["_sortIndex_"] ;
    }

    protected void CompareGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
      SaveSelectedRows() ;
      // Without restoring, a page change would fall back to the default sort and show rows in a
      // different order.
      RestoreSort() ;
      CompareGrid.PageIndex = e.NewPageIndex;
      BoundCompareGrid();
    }

    protected void CompareGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
      if (Session["CheckedNL"] != null) CheckedObjID = (Dictionary<string, string>)Session["CheckedNL"];

      // row is the absolute row position across pages, for example row 3 on page 2 at 20 per page
      // gives 43; it indexes RSSource, which holds every row, not only the current page.
      int row = e.Row.RowIndex + CompareGrid.PageSize * CompareGrid.PageIndex ;

      if (e.Row.DataItemIndex > -1)
      {
        if (e.Row.RowType == DataControlRowType.DataRow)
        {
          string check = "" ;
          // The checkbox is pre-checked when the session holds this absolute row's key.
          if (CheckedObjID.ContainsKey("nl" + row)) check = " checked=\"true\"";
                  
          SqlDataReader TestRS ;
          string test = "";
          SqlParameter[] param = new SqlParameter[1] ;
          // One query per data row finds this newsletter's matching deliveries; each result adds a
          // preview link for its language.
          param[0] = new SqlParameter("@ni", RSSource.Tables[0].Rows[row]["obj_id"]) ;
          string sql = "SELECT newsletterdelivery_id, fk_language_id FROM NL_DELIVERY WHERE (newsletter_id = @ni) AND (obj_type = 23) AND (test = 1) AND (status > 2)" ;
          TestRS = SqlHelper.ExecuteReader(Renmenex.Contact.DB.Connection, CommandType.Text, sql, param) ;

          string _url_ = UtilityReport.GetNewsletterPublicURL(RSSource.Tables[0].Rows[row]["obj_id"].ToString()) ;
          while (TestRS.Read())
          { 
            test += "<a href=\"" + _url_ + "/cp.aspx?ln="+ TestRS["fk_language_id"] + "&ni=" + TestRS["newsletterdelivery_id"].ToString() + "\" target=\"_new\"><img src=\"../img/class/class23-L" + TestRS["fk_language_id"] + ".gif\" border=\"0\" /></a>" ;
          }
          TestRS.Close() ;
          // The name "nl" plus row is the form key SaveSelectedRows reads; the title is
          // HTML-encoded because the cell text is raw HTML.
          e.Row.Cells[0].Text = "<input id=\"NLID"+ row + "\" type=\"checkbox\" name=\"nl" + row + "\" class=\"checkbox\" value=\"" + RSSource.Tables[0].Rows[row]["obj_id"].ToString() + "\"" + check + " /> " + HttpUtility.HtmlEncode(RSSource.Tables[0].Rows[row]["newsletter_title"].ToString());
          e.Row.Cells[1].Text = test ;
          try
          { 
            // If the value cannot be converted to a date, the exception is swallowed and the cell
            // keeps its bound text.
            e.Row.Cells[2].Text = Convert.ToDateTime(RSSource.Tables[0].Rows[row]["delivery_date"]).ToShortDateString();
          }
          catch {}
        }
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
          // The header cell at sortIndex gets a CSS class equal to the current direction, for
          // example "desc".
          e.Row.Cells[sortIndex].CssClass = sortDirection;
        }
      }
    }

    protected void SaveSelectedRows()
    {
      string objID ;
      Dictionary<string, string> TmpChecked = new Dictionary<string, string>() ;
          
      if (Session["CheckedNL"] != null) TmpChecked = (Dictionary<string, string>)Session["CheckedNL"];

      // Rows.Count covers only the current page; 20 times PageIndex plus i reproduces the absolute
      // row used in the checkbox names. Unchecked boxes are not posted, so a missing form key
      // removes that row.
      for (int i = 0 ; i < CompareGrid.Rows.Count ; i++)
      {
        objID = "nl" + Convert.ToString(20 * CompareGrid.PageIndex + i);
        if (Request.Form[objID] != null) 
        {
          // An existing key keeps its first value and is not overwritten.
          if (! TmpChecked.ContainsKey(objID)) TmpChecked.Add(objID, Request.Form[objID].ToString());
        }
        else TmpChecked.Remove(objID);
      }
      Session["CheckedNL"] = TmpChecked ;
    }

    protected void GenerateButton_Click(object sender, System.EventArgs e)
    {
      SaveSelectedRows() ;
      CheckedObjID = (Dictionary<string, string>)Session["CheckedNL"] ;

      int j = 1 ;
      string urlParams = "" ;
      // Takes at most four entries in dictionary enumeration order; two checked objects 57 and 60
      // give obj_id1=57&obj_id2=60&obj_id3=0&obj_id4=0.
      foreach (KeyValuePair<string,string> entry in CheckedObjID)
      {
        urlParams += "&obj_id" + j + "=" + Convert.ToInt32(entry.Value) ;
        j++;
        if (j > 4) break;
      }
      // Fills the remaining obj_id parameters up to obj_id4 with 0.
      for (int i = j ;  i < 5; i++) urlParams += "&obj_id" + i + "=0" ;
            
      if(j > 0)
        Response.Redirect("showreport.aspx" + "?report=nl_compare_overview" + urlParams) ;
    }

    protected void NLKatDropDownList_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      // A folder change keeps the current sort and loads the chosen folder's deliveries.
      RestoreSort() ;
      BoundCompareGrid() ;
    }
  }
}
