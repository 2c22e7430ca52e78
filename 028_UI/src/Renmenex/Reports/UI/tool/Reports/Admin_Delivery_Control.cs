/*
 * Admin page with two jobs: it copies delivery statistics from customer databases into CUStats,
 * and it opens a report through showreport.aspx. Page_Load builds the labels and the delivery-type
 * list on the first request and sets the dsn connection template on every request. The Update
 * click reads the customer list from CUStats and calls SaveGetDeliveryData once per listed
 * database. That method reads the database's deliveries and saves each one through
 * Save_AddressDelivery_Controlling. The Generate click only turns the drop-down and date fields
 * into a query string and redirects.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Labelling;

namespace Renmenex.Reports.UI.tool.Reports
{
    public class Admin_Delivery_Control : Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Connection string template whose [DBName] token is replaced before each use: with
        /// CUStats for the statistics store, or with a customer's DBName for that customer's data.
        /// </summary>
        protected string dsn;

        protected HtmlHead Head1;
        protected HtmlForm DeliveryOverviewForm;
        protected HtmlGenericControl TitleLabel;
        protected HtmlTableCell Tab1;
        protected HtmlGenericControl TitlePartLabel;
        protected Image ProgressImage;
        protected HtmlGenericControl DeliveryTypeLabel;
        protected DropDownList DeliveryTypeDropDown;
        protected CheckBox FromCheckBox;
        protected HtmlGenericControl DateFromLabel;
        protected TextBox DatumTextBox;
        protected CustomValidator cusvDateFrom;
        protected CheckBox ToCheckBox;
        protected HtmlGenericControl DateToLabel;
        protected TextBox DateToTextBox;
        protected CustomValidator cusvDateTo;
        protected Button UpdateButton;
        protected Button GenerateButton;
        protected HtmlGenericControl ContainerInfoPanel;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Created on every request with language 0, so this page's labels do not follow the
            // user's UI language.
            CULabelling = new Renmenex.Labelling.Labelling(0);

            // Labels and list items are only set on the first request; on postback the controls
            // keep them through view state, and inserting them again would add duplicate entries.
            if (!IsPostBack)
            {
                // Hidden through an inline style rather than Visible=false, so the image is still
                // rendered to the page.
                ProgressImage.Attributes.Add("style", "display: none");

                Labelling();
                InitList();
            }

            // Set after the first-request block but before any click handler, because ASP.NET
            // raises control events after Page_Load; UpdateNewsletterControl and
            // SaveGetDeliveryData rely on it.
            dsn = "Data Source=mysql;Password=YOUR_PASSWORD;Persist Security Info=True;User ID=YOUR_USER;Initial Catalog=[DBName];packet size=4096 ; min pool size=1;max pool size=100";
        }
        private void Labelling()
        {
            Page.Title = CULabelling.getString("RenmenexReportLabel");
            ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
            TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");
            Tab1.InnerText = CULabelling.getString("DeliveryControllingLabel");
            TitlePartLabel.InnerText = CULabelling.getString("DeliveryControllingLabel");
            DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
            DateToLabel.InnerText = CULabelling.getString("DateToLabel");
            DeliveryTypeLabel.InnerText = CULabelling.getString("DeliveryTypeLabel");
            GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
            UpdateButton.Text = CULabelling.getString("UpdateDataButton");
        }
        private void InitList()
        {
            DeliveryTypeDropDown.Items.Insert(0, CULabelling.getString("NewsletterLabel"));
            DeliveryTypeDropDown.Items[0].Value = "1";
            DeliveryTypeDropDown.Items[0].Selected = true;

            DeliveryTypeDropDown.Items.Insert(1, CULabelling.getString("CampaignLabel"));
            DeliveryTypeDropDown.Items[1].Value = "2";
        }

        protected void UpdateButton_Click(object sender, EventArgs e)
        {
            // Refreshes the stored statistics first, then makes both buttons visible.
            UpdateNewsletterControl();
            UpdateButton.Visible = true;
            GenerateButton.Visible = true;
        }
        protected void UpdateNewsletterControl()
        {
            SqlDataReader rsdb;
                    string sdsn = dsn.Replace("[DBName]", "CUStats");

                    // Each row of GetDeliveryCustomer names one customer database (DBName) and its
                    // DBID, handled one after another in the loop below.
                    rsdb = SqlHelper.ExecuteReader(sdsn, CommandType.StoredProcedure, "GetDeliveryCustomer");

                    while (rsdb.Read())
                    {
                        SaveGetDeliveryData((Convert.ToString(rsdb["DBName"])), (Convert.ToInt32(rsdb["DBID"])));
                    }
                    
                    rsdb.Close();
        }
        protected void SaveGetDeliveryData(string dbName, int DBID)
        {
            // Same template pointed at the customer's own database, so the count and delivery
            // queries below run there.
            string sdsn = dsn.Replace("[DBName]", dbName);
            // Contacts with fk_contactstatus_id below 11, counted once per database and stored
            // with every delivery row saved below.
            string AddressQuantity = SqlHelper.ExecuteScalar(sdsn, CommandType.Text, "SELECT COUNT(contact_id) AS CountContact FROM NL_CONTACT WHERE fk_contactstatus_id < 11").ToString();

            // Selects NL_DELIVERY rows with obj_type 23, status 3 and a test column equal to the
            // selected delivery type, each with its recipient count from a correlated subquery on
            // NL_DELIVERY_CONTACT.
            string strQuery = " SELECT fk_obj_id, newsletterdelivery_id, created, fk_language_id, Titel,";
            strQuery += " (SELECT COUNT(fk_contact_id) AS dc FROM NL_DELIVERY_CONTACT WHERE (fk_delivery_id = NL_DELIVERY.delivery_id)) AS DeliveryQuantity";
            strQuery += " FROM NL_DELIVERY";
            strQuery += " WHERE (obj_type = 23)" + " AND (test = @test) AND (status = 3)";

            SqlDataReader rsde;
            // The drop-down value goes in as a parameter rather than into the SQL text.
            rsde = SqlHelper.ExecuteReader(sdsn, CommandType.Text, strQuery, new SqlParameter("@test", DeliveryTypeDropDown.SelectedValue));

            // Writes go to CUStats, not to the customer database that rsde reads from.
            var sp_dsn = dsn.Replace("[DBName]", "CUStats");

            while (rsde.Read())
            {
                // A fresh parameter array per row, mapping the DBID, the per-database address
                // count and six reader columns onto the stored procedure's eight parameters.
                SqlParameter[] sp_params = {
												   new SqlParameter("@fk_db_id", SqlDbType.Int),
												   new SqlParameter("@AddressQuantity", SqlDbType.Int),
												   new SqlParameter("@fk_obj_id", SqlDbType.Int),
												   new SqlParameter("@fk_newsletterdelivery_id", SqlDbType.Int),
												   new SqlParameter("@created", SqlDbType.DateTime),
												   new SqlParameter("@fk_language_id", SqlDbType.SmallInt),
												   new SqlParameter("@DeliveryTitle", SqlDbType.VarChar, 250),
												   new SqlParameter("@DeliveryQuantity", SqlDbType.Int)
											   };
                sp_params[0].Value = DBID;
                // The scalar came back as a string above and is turned back into an Int32 here.
                sp_params[1].Value = Convert.ToInt32(AddressQuantity);
                sp_params[2].Value = rsde["fk_obj_id"];
                sp_params[3].Value = rsde["newsletterdelivery_id"];
                sp_params[4].Value = rsde["created"];
                sp_params[5].Value = rsde["fk_language_id"];
                sp_params[6].Value = rsde["Titel"];
                sp_params[7].Value = rsde["DeliveryQuantity"];

                // One stored-procedure call per delivery row read from the customer database.
                SqlHelper.ExecuteNonQuery(sp_dsn, CommandType.StoredProcedure, "Save_AddressDelivery_Controlling", sp_params);
            }
            rsde.Close();
        }
        /// <summary>
        /// Builds the report URL: a date is sent only when its box is ticked and its text is not
        /// empty, otherwise 0 is sent; e.g. both unticked with value 1 selected gives
        /// ?report=Admin_CustomControlling&amp;DeliveryType=1&amp;to=0&amp;from=0.
        /// </summary>
        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            string viewName = "Admin_CustomControlling";
            string rpt = "?report=" + viewName;
            rpt += "&DeliveryType="+ DeliveryTypeDropDown.SelectedValue;
                        
            if (ToCheckBox.Checked && DateToTextBox.Text != "")
            {
                rpt += "&to=" + DateToTextBox.Text;
            }
            else
            {
                rpt += "&to=0";
            }
            if (FromCheckBox.Checked && DatumTextBox.Text != "")
            {
                rpt += "&from=" + DatumTextBox.Text;
            }
            else
            {
                rpt += "&from=0";
            }

            // Response.Redirect with one argument ends the current request here.
            Response.Redirect("showreport.aspx" + rpt);
        }
    }
}
