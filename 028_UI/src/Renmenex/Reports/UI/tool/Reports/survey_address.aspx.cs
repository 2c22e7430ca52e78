/*
 * Lists the surveys of a rubric and archive in a sortable, pageable grid with one radio button per
 * row. It then redirects to showreport.aspx with the chosen survey, status, language, date range
 * and report type. The first request ticks the to-date checkbox, fills the three dropdowns and
 * binds the grid. Later requests rebind only from sort and paging events, and the sort field and
 * direction are carried between requests in view state. The selected survey id is read from the
 * posted radio group "report", not from a server control.
 */
using System;
using System.Data;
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
  /// Zusammenfassung für Survey_Address.
  /// </summary>
  public class Survey_Address : System.Web.UI.Page
  {
    protected Renmenex.Labelling.Labelling CULabelling;
    protected int MaskLanguage;

    protected System.Data.DataSet RSSource;
    protected string RubricID;
    protected string ArchivID;
    protected string ObjID;
    protected string PageText;

    protected HtmlHead Head1;
    protected HtmlForm DeliveryOverviewForm;
    protected HtmlGenericControl TitleLabel;
    protected HtmlAnchor Tab1;
    protected HtmlTableCell Tab2;
    protected HtmlGenericControl TitlePartLabel;
    protected ValidationSummary summary;
    protected HtmlGenericControl StatisticLabel;
    protected DropDownList StatisticTypeDropDown;
    protected HtmlGenericControl StatusLabel;
    protected DropDownList StatusDropDown;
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
    protected GridView SurveyGrid;
    protected HtmlGenericControl ContainerInfoPanel;

    
    /// <summary>
    /// Defaults used for the first bind. Every request starts from these values, and the sort and
    /// paging handlers overwrite them before rebinding.
    /// </summary>
    protected int sortIndex = 0;
    protected string sortExpression = "survey_caption";
    protected string sortDirection = "asc";
    

    UtilityReport UtilityReport = new UtilityReport();

    protected void Page_Load(object sender, System.EventArgs e)
    {
      MaskLanguage = 0;

      try
      {
        MaskLanguage = ContentUpdate.Identity.UILanguageId;
      }
      catch { }

      CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

      RubricID = Request.QueryString["rid"];
      ArchivID = Request.QueryString["aid"];
      Tab1.Attributes.Add("href", "survey_overview.aspx?rid=" + RubricID + "&aid=" + ArchivID);

      Labelling();
      if (!IsPostBack)
      {
        InitCalendar();
        InitList();
        BoundSurveyGrid();
      }
    }

    #region Labelling
    private void Labelling()
    {
      Page.Title = CULabelling.getString("RenmenexReportLabel");
      ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
      TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");
      Tab1.InnerText = CULabelling.getString("OverviewLabel");
      Tab2.InnerText = CULabelling.getString("AddressDataLabel");
      TitlePartLabel.InnerText = CULabelling.getString("SurveyLabel");

      StatisticLabel.InnerText = CULabelling.getString("StatisticsLabel");
      StatusLabel.InnerText = CULabelling.getString("StatusLabel");
      LanguageLabel.InnerText = CULabelling.getString("LanguageLabel");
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
    #endregion
    private void InitCalendar()
    {
      ToCheckBox.Checked = true;
    }

    private void InitList()
    {

      ContactStates ContactStates = new Renmenex.Contact.ContactStates(MaskLanguage);

      StatusDropDown.Items.Clear();
      // The "All" entry is inserted after binding, so it sits first with value "0" and is
      // preselected.
      StatusDropDown.AppendDataBoundItems = true;
      StatusDropDown.DataSource = ContactStates;
      StatusDropDown.DataTextField = "ContactStatusName";
      StatusDropDown.DataValueField = "ID";
      StatusDropDown.DataBind();

      StatusDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
      StatusDropDown.Items[0].Value = "0";
      StatusDropDown.Items[0].Selected = true;

      Renmenex.ContentUpdate.Languages languages = new Renmenex.ContentUpdate.Languages();
      languages.Load(0);

      LanguageDropDown.Items.Clear();
      LanguageDropDown.AppendDataBoundItems = true;
      LanguageDropDown.DataSource = languages;
      LanguageDropDown.DataTextField = "Name";
      LanguageDropDown.DataValueField = "ID";
      // Here the "All" entry, value "99", is inserted before DataBind, and AppendDataBoundItems
      // keeps it ahead of the language items. The Clear calls stop repeated fills from duplicating
      // entries.
      LanguageDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
      LanguageDropDown.Items[0].Value = "99";
      LanguageDropDown.Items[0].Selected = true;
      LanguageDropDown.DataBind();

      // Value "1" maps to sr_all_person; any other value falls to sr_address.
      StatisticTypeDropDown.Items.Insert(0, " " + CULabelling.getString("AddressDataLabel"));
      StatisticTypeDropDown.Items[0].Value = "0";
      StatisticTypeDropDown.Items[0].Selected = true;
      StatisticTypeDropDown.Items.Insert(1, " " + CULabelling.getString("AllPersonAddress"));
      StatisticTypeDropDown.Items[1].Value = "1";
    }

    protected void GenerateButton_Click(object sender, System.EventArgs e)
    {
      string Report = "";
      string strURL = "";
      switch (StatisticTypeDropDown.SelectedValue)
      {
        case "1": Report = "sr_all_person";
          break;
        default: Report = "sr_address";
          break;
      }
      strURL = "?report=" + Report;
      // The survey id comes from the ticked radio in the posted "report" group. When none is
      // posted, "1" is sent.
      strURL = strURL + "&obj_id=" + ((Request.Form["report"] != null) ? Request.Form["report"].ToString() : "1");
      strURL = strURL + "&status=" + StatusDropDown.SelectedValue;
      strURL = strURL + "&language=" + LanguageDropDown.SelectedValue;

      // Each date is sent only when its checkbox is ticked and its text box is filled; otherwise
      // "0" is sent under the names "to" and "from".
      if (ToCheckBox.Checked && DateToTextBox.Text != "")
      {
        strURL = strURL + "&to=" + DateToTextBox.Text;
      }
      else
      {
        strURL += "&to=0";
      }
      if (FromCheckBox.Checked && DatumTextBox.Text != "")
      {
        strURL = strURL + "&from=" + DatumTextBox.Text;
      }
      else
      {
        strURL += "&from=0";
      }

      Response.Redirect("showreport.aspx" + strURL);
    }

    private void BoundSurveyGrid()
    {
      // The sort is saved before binding, so later sort and paging events can read it back. The
      // page size is fixed at 20 here.
      ViewState["_sortExpression_"] = sortExpression;
      ViewState["_sortDirection_"] = sortDirection;

      SurveyGrid.PageSize = 20;

      RSSource = UtilityReport.GetSurveyList(RubricID, ArchivID, sortExpression + " " + sortDirection);

      SurveyGrid.DataSource = RSSource;
      SurveyGrid.DataBind();
      SurveyGrid.Visible = true;
    }

    protected void SurveyGrid_Sorting(object sender, GridViewSortEventArgs e)
    {
      // Expressions are "index field". The stored direction is compared against uppercase "DESC".
      // So the first repeat click on survey_caption turns the stored "asc" into "DESC", and the
      // next click turns it into "ASC". A different field keeps the default "asc".
      sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
      sortExpression = e.SortExpression.Split(' ')[1];
      if (e.SortExpression != string.Empty)
      {
        if (sortExpression == ViewState["_sortExpression_"].ToString())
        {
          sortDirection = (ViewState["_sortDirection_"].ToString() == "DESC" ? "ASC" : "DESC");
        }
      }
      BoundSurveyGrid();
    }


    protected void SurveyGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
      SurveyGrid.PageIndex = e.NewPageIndex;
      // The fields are reset on each request, so paging restores the sort from view state to keep
      // the order.
      if (ViewState["_sortExpression_"] != null)
      {
        sortExpression = ViewState["_sortExpression_"].ToString();
      }
      if (ViewState["_sortDirection_"] != null)
      {
        sortDirection = ViewState["_sortDirection_"].ToString();
      }
      BoundSurveyGrid();
    }

    protected void SurveyGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {


      // Absolute row index into RSSource. Only row 0, the first survey on page one, is
      // pre-checked. All radios share the name "report", so exactly one value is posted.
      int row = e.Row.RowIndex + SurveyGrid.PageSize * SurveyGrid.PageIndex;
      if (e.Row.DataItemIndex > -1)
      {
        if (e.Row.RowType == DataControlRowType.DataRow)
        {
          string checkedAttribute = "";
          if (row == 0)
          {
            checkedAttribute = "checked=\"true\"";
          }

          e.Row.Cells[0].Text = "<input id=\"NLID" + row + "\" type=\"radio\" name=\"report\" class=\"RadioButton\" value=\"" + (RSSource.Tables[0]).Rows[row]["survey_id"].ToString()
              + "\"" + checkedAttribute + " /> " + HttpUtility.HtmlEncode((RSSource.Tables[0]).Rows[row]["survey_caption"].ToString());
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
          // The header cell at sortIndex gets the direction as its CSS class. Because sortIndex is
          // not stored, it is 0 outside a sort event.
          e.Row.Cells[sortIndex].CssClass = sortDirection;
        }
      }
    }


  }
}
