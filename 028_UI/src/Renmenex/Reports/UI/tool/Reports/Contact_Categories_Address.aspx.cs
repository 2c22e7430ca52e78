/*
 * Builds a selection page where the user ticks topics grouped by category and picks a statistic
 * type, contact status and language. It then redirects to showreport.aspx with these choices as
 * query parameters. Page_Load loads categories and topics and binds the Category repeater on every
 * request, so each item's nested topic grid is rebuilt on postbacks too. Labels and drop-down
 * lists are filled only on the first request, which lets view state keep the user's selections.
 * Category_ItemDataBound filters topics per category and wires TopicGrid_ItemDataBound, which
 * writes raw checkbox HTML named CatTopicID. GenerateButton_Click then reads those checkboxes from
 * Request.Form, not from server controls.
 */
using System;
using System.Data;
using System.ComponentModel;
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
  public class Contact_Categories_Address : System.Web.UI.Page
  {
    protected Renmenex.Labelling.Labelling CULabelling ;
    protected Renmenex.Contact.Labelling DBLabelling ;
    protected int MaskLanguage ;

    private Categories categories ;
    protected DataSet dsCategories ;
    protected DataSet dsTopics ;

    protected System.Web.UI.HtmlControls.HtmlHead Head1;
    protected System.Web.UI.HtmlControls.HtmlForm form1;

    protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel ;
    protected System.Web.UI.HtmlControls.HtmlAnchor Tab1 ;
    protected System.Web.UI.HtmlControls.HtmlAnchor Tab2 ;
    protected System.Web.UI.HtmlControls.HtmlTableCell Tab3 ;
    protected System.Web.UI.HtmlControls.HtmlAnchor Tab4 ;
    protected System.Web.UI.HtmlControls.HtmlTableCell TdTab5;
    protected System.Web.UI.HtmlControls.HtmlAnchor Tab5; 

    protected System.Web.UI.HtmlControls.HtmlGenericControl divCondition;
    protected System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel ;
    protected System.Web.UI.WebControls.Repeater Category ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl StatisticTypeLabel ;

    protected System.Web.UI.WebControls.DropDownList StatisticTypeDropDown ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl StatusLabel ;

    protected System.Web.UI.WebControls.DropDownList StatusDropDown ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl LanguageLabel ;

    protected System.Web.UI.WebControls.DropDownList LanguageDropDown ;

    protected System.Web.UI.WebControls.Button GenerateButton ;
    protected System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;


    protected void Page_Load(object sender, System.EventArgs e)
    {
      // Starts at 0 so that, if reading the identity's UI language throws, labels and categories
      // still load with language 0.
      MaskLanguage = 0 ;
      try
      {
        MaskLanguage = Identity.UILanguageId ;
      }
      catch
      {
      } 
      CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage) ;

      categories = new Categories() ;
      categories.LanguageID = MaskLanguage.ToString() ; 
      // Loaded on every request, postbacks included, because the repeater below is rebound each
      // time.
      categories.Load() ;

      dsCategories = categories.CategoryList ;
      dsTopics = categories.TopicList ;
      
      // Rebinding on postback recreates the repeater items and the raw checkboxes inside them, so
      // they render again after a click.
      Category.DataSource = dsCategories ;
      Category.DataBind() ;

      // Labels and list items are set only on the first request; on postback, view state restores
      // them along with the chosen values.
      if ( ! IsPostBack)
      {
        Labelling() ;
        InitList();
      } 
    }

    private void Labelling()
    {

      this.Page.Title = CULabelling.getString("RenmenexReportLabel") ;
      ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");

      TitleLabel.InnerText = CULabelling.getString("StatisticsLabel") ;
      Tab1.InnerText = CULabelling.getString("ContactLabel") ;
      Tab1.Attributes.Add("href", "contact_overview.aspx") ;
   

      Tab2.InnerText = CULabelling.getString("AddressDataLabel") ;
      Tab2.Attributes.Add("href", "contact_address.aspx") ;
   

      Tab3.InnerText = CULabelling.getString("CategoryAddressLabel") ;
      
      Tab4.InnerText = CULabelling.getString("UnSubscriberLabel") ;
      Tab4.Attributes.Add("href", "contact_categories_un_subscribe.aspx") ;

      // The fifth tab is shown only when this check returns true; otherwise its whole table cell
      // is hidden.
      if (UtilityReport.IsActivePublicShortContactUrlStatistic())
      {
          TdTab5.Visible = true;
          Tab5.InnerText = CULabelling.getString("AddressDataWithProfileLabel");
          Tab5.Attributes.Add("href", "Contact_New_Subscription.aspx");
      } else {
          TdTab5.Visible = false;
      }
   

      TitlePartLabel.InnerText = CULabelling.getString("CategoryAddressLabel") ;
      StatusLabel.InnerText = CULabelling.getString("StatusLabel") ;
      LanguageLabel.InnerText = CULabelling.getString("LanguageLabel") ;
      StatisticTypeLabel.InnerText = CULabelling.getString("StatisticsLabel") ;
      
      GenerateButton.Text = CULabelling.getString("BuildStatisticsButton") ;
    }

    private void InitList()
    {

      ContactStates contactStates = new ContactStates(MaskLanguage) ;
      StatusDropDown.Items.Clear() ;
      // With Items cleared first, AppendDataBoundItems only keeps the inserted "All" entry from
      // being dropped if the list is bound again.
      StatusDropDown.AppendDataBoundItems = true ;
      StatusDropDown.DataSource = contactStates ;
      StatusDropDown.DataTextField = "ContactStatusName" ;
      StatusDropDown.DataValueField = "ID" ;
      StatusDropDown.DataBind() ;

      // The "All" status entry is inserted after binding at index 0 with value "0" and starts
      // selected.
      StatusDropDown.Items.Insert(0, CULabelling.getString("AllLabel")) ;
      StatusDropDown.Items[0].Value = "0" ;
      StatusDropDown.Items[0].Selected = true ;

      Languages Langs = new Languages() ;
      Langs.Load(0);
      LanguageDropDown.Items.Clear();
      LanguageDropDown.AppendDataBoundItems = true;
      LanguageDropDown.DataSource = Langs;
      LanguageDropDown.DataTextField = "Name";
      LanguageDropDown.DataValueField = "ID";
      // Unlike the status list, the "All" language entry is inserted before DataBind, and
      // AppendDataBoundItems makes the languages append after it. Its value "99" is passed
      // unchanged as the lang parameter.
      LanguageDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
      LanguageDropDown.Items[0].Value = "99";
      LanguageDropDown.Items[0].Selected = true;
      LanguageDropDown.DataBind();

      // Values "0" to "7" are the keys the switch in GenerateButton_Click maps to report names.
      StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("CompanyMailingLabel")) ;
      StatisticTypeDropDown.Items[0].Value = "0" ;
      StatisticTypeDropDown.Items[0].Selected = true ;
      StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("CompanyContactMailingLabel")) ;
      StatisticTypeDropDown.Items[1].Value = "1" ;
      StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("ContactMailingLabel")) ; 
      StatisticTypeDropDown.Items[2].Value = "2" ;
      StatisticTypeDropDown.Items.Insert(3, CULabelling.getString("CompanyPhoneLabel")) ; 
      StatisticTypeDropDown.Items[3].Value = "3" ;
      StatisticTypeDropDown.Items.Insert(4, CULabelling.getString("CompanyContactPhoneLabel")) ; 
      StatisticTypeDropDown.Items[4].Value = "4" ;
      StatisticTypeDropDown.Items.Insert(5, CULabelling.getString("ContactPhoneLabel")) ; 
      StatisticTypeDropDown.Items[5].Value = "5" ;
      StatisticTypeDropDown.Items.Insert(6, CULabelling.getString("AllCompanyAddress")) ;
      StatisticTypeDropDown.Items[6].Value = "6";
      StatisticTypeDropDown.Items.Insert(7, CULabelling.getString("AllPersonAddress")) ;
      StatisticTypeDropDown.Items[7].Value = "7";
    }

    protected void GenerateButton_Click(object sender, System.EventArgs e)
    {

      // Redirects only when at least one CatTopicID checkbox was posted; otherwise the click does
      // nothing and the page renders again.
      if ((Request.Form["CatTopicID"] != null) && (Request.Form["CatTopicID"].Length > 0))
      {
        string reportname = "" ;
        string param = "" ;
        // For example, "3" gives cat_phone_company with cp=0 and "4" the same report with cp=1.
        // "0", like any unexpected value, falls to the default cat_mailing_company with cp=0,
        // while "1" gives that report with cp=1.
        switch (StatisticTypeDropDown.SelectedValue)
        {
          case "1" :
            reportname = "cat_mailing_company" ;
            param = "&cp=1";
            break;
          case "2" :
            reportname = "cat_mailing_person" ;
            param = "&cp=0";
            break ;
          case "3" :
            reportname = "cat_phone_company" ;
            param = "&cp=0";
            break ;
          case "4" :
            reportname = "cat_phone_company" ;
            param = "&cp=1";
            break ;
          case "5" :
            reportname = "cat_phone_person" ;
            param = "&cp=0";
            break ;
          case "6" :
            reportname = "cat_all_company" ;
            param = "&cp=0";
            break;
          case "7" :
            reportname = "cat_all_person" ;
            param = "&cp=0";
            break;
          default :
            reportname = "cat_mailing_company" ;
            param = "&cp=0";
            break ;
        }
        // NEW: Compose URL with PARAMETERS
        string URL = "?report=" + reportname + param;
        URL += "&status=" + StatusDropDown.SelectedValue;
        URL += "&lang=" + LanguageDropDown.SelectedValue;
        // Several checked boxes with the same name post as one comma-joined value, so "12,15"
        // becomes "12;15" here.
        URL += "&cattopicid=" + Request.Form["CatTopicID"].Replace(",", ";");
        // Both of these parameters are fixed at 0 whatever the form holds.
        URL += "&catorid=0";
        URL += "&catandid=0";

        Response.Redirect("showreport.aspx" + URL);
      }

    }

    protected void Category_ItemDataBound(object sender, System.Web.UI.WebControls.RepeaterItemEventArgs e)
    {
      if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
      {
        // Indexing the table by ItemIndex relies on the repeater being bound directly to
        // dsCategories, so item order equals row order.
        string CategoryID = dsCategories.Tables[0].Rows[e.Item.ItemIndex]["fk_categories_id"].ToString() ;
        GridView TopicGrid ;
        DataView dv = new DataView() ;
        dv.Table = dsTopics.Tables[0] ;
        TopicGrid = (GridView)e.Item.FindControl("TopicGrid") ;
        // The handler must be attached before the DataBind below, or the grid cells would not be
        // rewritten into checkboxes.
        TopicGrid.RowDataBound += TopicGrid_ItemDataBound ;
        HtmlGenericControl HeaderItem = (HtmlGenericControl)e.Item.FindControl("HeaderItem") ;
        // The category name is HTML-encoded because it is written as InnerHtml.
        HeaderItem.InnerHtml = HttpUtility.HtmlEncode(dsCategories.Tables[0].Rows[e.Item.ItemIndex]["category"].ToString());
        HtmlGenericControl AndOrDiv = (HtmlGenericControl)e.Item.FindControl("AndOrDiv");
        // Limits the shared topic table to this category's rows; the DataView leaves dsTopics
        // itself unfiltered.
        dv.RowFilter = "fk_categories_id= " + CategoryID;
        // This header is a fixed literal rather than a CULabelling string, so it does not follow
        // the UI language.
        TopicGrid.Columns[3].HeaderText = "Ausgewählt";
        TopicGrid.Columns[2].Visible = false;
        // Writes a hidden CatID plus an Or/And radio pair per category; the radio group name
        // includes the category ID so each category has its own group, with Or checked first.
        AndOrDiv.InnerHtml = "<input type=\"hidden\" name=\"CatID\" value=\"" + CategoryID + "\">" + "Oder:" + "<input type=\"radio\" name=\"Condition" + CategoryID + "\" value=\"Or\" checked /> Und:" + "<input type=\"radio\" name=\"Condition" + CategoryID + "\" value=\"And\"  />";
        if (dv.Count > 0)
        {
          TopicGrid.DataSource = dv ;
          TopicGrid.DataBind() ;
          TopicGrid.Visible = true ;
        }
        else
        {
          // A category with no topics hides its whole repeater item, header and radio buttons
          // included.
          e.Item.Visible = false ;
        }
      }
    }

    private void TopicGrid_ItemDataBound(object sender, System.Web.UI.WebControls.GridViewRowEventArgs e)
    {

      string CheckboxChecked = "" ;
      string CheckboxDisabled = "" ;
      // DataItemIndex is -1 for header and footer rows, so only data rows are rewritten.
      if (e.Row.DataItemIndex > -1)
      {
        // Cell 4 renders the bound value as "True" for topics to preselect; cell 0 holds the topic
        // ID used as each checkbox value.
        TableCell cell = e.Row.Cells[4];
        if (cell.Text == "True")
        {
          CheckboxChecked = "Checked" ;
        }
        e.Row.Cells[2].Text = "<input type=\"checkbox\" class=\"box\" value=\"" + e.Row.Cells[0].Text + "\" name=\"CatTopicVisibleID\" " + CheckboxDisabled + " >" ;
        // This checkbox posts as CatTopicID with the topic ID, which is the value
        // GenerateButton_Click reads.
        e.Row.Cells[3].Text = "<input type=\"checkbox\" class=\"box\" value=\"" + e.Row.Cells[0].Text + "\" id=\"CatTopicID\" name=\"CatTopicID\" " + CheckboxChecked + " >" ;
      }
    }
  }
  

}
