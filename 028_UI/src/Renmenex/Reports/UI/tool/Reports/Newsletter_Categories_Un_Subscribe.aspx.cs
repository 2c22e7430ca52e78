/*
 * Builds a page where the user picks newsletter topics grouped by category, a report type and an
 * optional date range, then redirects to showreport.aspx with these choices in the query string.
 * On every request Page_Load loads the categories and topics for the UI language and rebinds the
 * Category repeater. Each repeater item filters the topic table down to its own category and binds
 * a nested grid, and that grid's rows are rewritten as raw checkbox inputs. Labels, tab links and
 * the two-entry report type list are set on the first request only. GenerateButton_Click reads the
 * ticked topics from the posted form, not from server controls.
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
using Renmenex.Labelling;

namespace Renmenex.Reports.UI.tool.Reports
{
  /// <summary>
  /// Zusammenfassung für Newsletter_Categories_Un_Subscribe.
  /// </summary>
  public class Newsletter_Categories_Un_Subscribe : System.Web.UI.Page
  {
    protected Renmenex.Labelling.Labelling CULabelling;
    protected Renmenex.Contact.Labelling DBLabelling;
    /// <summary>
    /// UI language id. It stays 0 when reading it from the identity throws.
    /// </summary>
    protected int MaskLanguage;
    /// <summary>
    /// Loader whose CategoryList and TopicList fill dsCategories and dsTopics. Only the first table
    /// of each is used.
    /// </summary>
    private Renmenex.Contact.Categories categories;
    protected System.Data.DataSet dsCategories;
    protected System.Data.DataSet dsTopics;

    protected HtmlHead Head1;
    protected HtmlForm Form1;
    protected HtmlGenericControl TitleLabel;
    protected HtmlAnchor Tab1;
    protected HtmlAnchor Tab2;
    protected HtmlAnchor Tab3;
    protected HtmlTableCell Tab4;
    protected HtmlTableCell TdTab5;
    protected HtmlAnchor Tab5;
    protected HtmlGenericControl TitlePartLabel;
    protected Repeater Category;
    protected Literal MessageLiteral;
    protected HtmlGenericControl StatisticLabel;
    protected DropDownList StatisticTypeDropDown;
    protected CheckBox FromCheckBox;
    protected HtmlGenericControl LabelDateFrom;
    protected TextBox TxtBoxDateFrom;
    protected CheckBox ToCheckBox;
    protected HtmlGenericControl LabelDateTo;
    protected TextBox TxtBoxDateTo;
    protected Button GenerateButton;
    protected HtmlGenericControl ContainerInfoPanel;


    protected void Page_Load(object sender, System.EventArgs e)
        {
            // The empty catch swallows any failure from the identity lookup, so a failed lookup
            // leaves the language at this default of 0.
            MaskLanguage = 0;

            try
            {
                MaskLanguage = ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
            }

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            categories = new Renmenex.Contact.Categories();
            categories.LanguageID = MaskLanguage.ToString();
            categories.Load();
            dsCategories = categories.CategoryList;
            dsTopics = categories.TopicList;

            // Binding runs on postbacks too, so the item handler rebuilds the nested topic grids
            // on every request, ahead of GenerateButton_Click in the page lifecycle.
            Category.DataSource = dsCategories;
            Category.DataBind();

            // Labels and the report type list are filled only on the first request; this method
            // does not set them again on a postback.
            if (!IsPostBack)
            {
                Labelling();
                InitList();

            }
        }
        #region Labelling
        protected void Labelling()
        {
            Page.Title = CULabelling.getString("RenmenexReportLabel");
            ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
            TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");

            Tab1.InnerText = CULabelling.getString("ContactLabel");
            Tab1.Attributes.Add("href", "contact_overview.aspx");
            Tab2.InnerText = CULabelling.getString("AddressDataLabel");
            Tab2.Attributes.Add("href", "contact_address.aspx");
            Tab3.InnerText = CULabelling.getString("CategoryAddressLabel");
            Tab3.Attributes.Add("href", "contact_categories_address.aspx");
            Tab4.InnerText = CULabelling.getString("UnSubscriberLabel");

            // The fifth tab's whole cell is shown only when UtilityReport reports the public short
            // contact URL statistic as active; otherwise the cell is hidden.
            if (UtilityReport.IsActivePublicShortContactUrlStatistic())
            {
              TdTab5.Visible = true;
              Tab5.InnerText = CULabelling.getString("AddressDataWithProfileLabel");
              Tab5.Attributes.Add("href", "Contact_New_Subscription.aspx");
            }
            else 
            {
              TdTab5.Visible = false;
            }
            
            TitlePartLabel.InnerText = CULabelling.getString("NewsletterLabel");
            StatisticLabel.InnerText = CULabelling.getString("StatisticsLabel");

            GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
            LabelDateFrom.InnerText = CULabelling.getString("DateFromLabel");
            LabelDateTo.InnerText = CULabelling.getString("DateToLabel");
        }
        #endregion
        private void InitList()
        {

            // Value "0" is preselected and maps to NL_CAT_Unsubscribe_Overview in
            // GenerateButton_Click; value "1" maps to NL_CAT_Subscribe_Overview.
            StatisticTypeDropDown.Items.Insert(0, "Austragungsreport Kategorien");
            StatisticTypeDropDown.Items[0].Value = "0";
            StatisticTypeDropDown.Items[0].Selected = true;
            StatisticTypeDropDown.Items.Insert(1, "Eintragungsreport Kategorien");
            StatisticTypeDropDown.Items[1].Value = "1";

        }

        protected void Category_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            // Header, footer and separator items are skipped. The item index is used as a row
            // index into dsCategories table 0, which lines up only because the repeater is bound
            // to that same data set.
            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {

                string CategoryID = dsCategories.Tables[0].Rows[e.Item.ItemIndex]["fk_categories_id"].ToString();

                GridView topic;
                DataView TopicDataView = new DataView();

                TopicDataView.Table = dsTopics.Tables[0];

                topic = ((GridView)e.Item.FindControl("TopicGrid"));

                // The row handler is attached to each item's grid before that grid is bound, so
                // TopicGrid_ItemDataBound rewrites all of its rows.
                topic.RowDataBound += new GridViewRowEventHandler(TopicGrid_ItemDataBound);

                HtmlGenericControl Headeritem = (HtmlGenericControl)e.Item.FindControl("HeaderItem");
                Headeritem.InnerHtml = HttpUtility.HtmlEncode(dsCategories.Tables[0].Rows[e.Item.ItemIndex]["category"].ToString());

                HtmlGenericControl andOrDiv = (HtmlGenericControl)e.Item.FindControl("AndOrDiv");

                // The category id text is placed into the filter expression. For id 7 it reads
                // "fk_categories_id= 7", and only that category's topics remain in the view.
                TopicDataView.RowFilter = "fk_categories_id= " + CategoryID;

                topic.Columns[3].HeaderText = "Ausgewählt";

                topic.Columns[2].Visible = false;

                // Writes a hidden CatID input and an Or/And radio pair named "Condition" plus the
                // category id, with Or checked. These are plain HTML, so their values exist only
                // in the posted form.
                andOrDiv.InnerHtml = "<input type=\"hidden\" name=\"CatID\" value=\"" + CategoryID + "\">Oder:<input type=\"radio\" name=\"Condition" + CategoryID + "\" value=\"Or\" checked /> Und:<input type=\"radio\" name=\"Condition" + CategoryID + "\" value=\"And\"  />";

                // A category without topics hides its whole repeater item, header included.
                if (TopicDataView.Count > 0)
                {
                    topic.DataSource = TopicDataView;
                    topic.DataBind();
                    topic.Visible = true;
                }
                else
                {
                    e.Item.Visible = false;
                }




            }
        }

        private void TopicGrid_ItemDataBound(object sender, GridViewRowEventArgs e)
        {
            string checkBoxResult = "";
            string checkBoxResultVisible = "";

            // DataItemIndex is -1 for header and footer rows, so only data rows are rewritten.
            if (e.Row.DataItemIndex > -1)
            {


                // Cell 4 holding the text "True" pre-ticks the topic's checkbox. Cell 0 holds the
                // topic id, which becomes the value of both checkboxes.
                if (e.Row.Cells[4].Text == "True")
                {
                    checkBoxResult = "Checked";

                }
                e.Row.Cells[2].Text = "<input type=\"checkbox\" class=\"box\" value=\"" + e.Row.Cells[0].Text + "\" name=\"CTopicVisibleID\" " + checkBoxResultVisible + " >";
                // Every topic checkbox on the page shares the name TopicID, so the browser posts
                // all ticked values under one key. Request.Form then joins them with commas, so
                // topics 3 and 9 give "3,9".
                e.Row.Cells[3].Text = "<input type=\"checkbox\" class=\"box\" value=\"" + e.Row.Cells[0].Text + "\" id=\"TopicID\" name=\"TopicID\" " + checkBoxResult + " >";


            }
        }
        protected void GenerateButton_Click(object sender, System.EventArgs e)
        {

            string Report = "";
            
            // A selected value other than "0" or "1" leaves Report empty.
            switch (StatisticTypeDropDown.SelectedValue)
            {
                case "0": Report = "NL_CAT_Unsubscribe_Overview";
                    break;
                case "1": Report = "NL_CAT_Subscribe_Overview";
                    break;
               
            }

            string strURL = "?report=" + Report;

            // A date is sent only when its checkbox is ticked and its text box is not empty;
            // otherwise "0" is sent in its place. For example, with only the to-date ticked and
            // filled, the query carries "&bis=" plus that text and "&von=0".
            if (ToCheckBox.Checked && TxtBoxDateTo.Text != "")
            {
                strURL = strURL + "&bis=" + TxtBoxDateTo.Text;
            }
            else
            {
                strURL += "&bis=0";
            }
            if (FromCheckBox.Checked && TxtBoxDateFrom.Text != "")
            {
                strURL = strURL + "&von=" + TxtBoxDateFrom.Text;
            }
            else
            {
                strURL += "&von=0";
            }
           
            // The posted TopicID list is appended unchanged. With nothing ticked, Request.Form
            // returns null and the parameter is left empty.
            strURL = strURL + "&categories=" + Request.Form["TopicID"];

            // Response.Redirect with a single argument ends the current response.
            Response.Redirect("showreport.aspx" + strURL);

        }

    }
}
