/*
 * Sends SMS messages to subscribers of chosen topics and edits the SMS info setting, with the two
 * views switched by the "tab" query value. On the first request it lists active categories, and
 * BindCat fills each category with its SMS-enabled topics or hides it when it has none. Sending is
 * two steps. SendButton_Click collects the checked topic ids, creates the SMS, shows the recipient
 * count and keeps the new id in view state. OKButton_Click then sends it, or CancelButton_Click
 * drops the id.
 */
using Renmenex.ContentUpdate;
using System;
using System.Collections.Generic;
using System.Web.UI.WebControls;
using Renmenex.Labelling;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using System.Web.UI;

namespace Renmenex.Contact.UI.Address
{
    public partial class SendSMS : System.Web.UI.Page
    {

        #region Events

        protected void Page_Load(object sender, EventArgs e)
        {
            string[] TabCaptions = { "SMS-Versand", "Einstellungen"};
            string[] TabLinks = { "../sendsms.aspx?tab=1", "../sendsms.aspx?tab=2" };
            TabBar1.TabCaption = TabCaptions;
            TabBar1.TabLinks = TabLinks;

            
            
            // A missing tab or "1" shows the send view. Any other value shows the settings view.
            if (Request.QueryString["tab"] == null || Request.QueryString["tab"] == "1")
            {
                TabBar1.SelectedTab = 0;
                properties.Visible = false;
                sendsms.Visible = true;
            }
            else
            {
                TabBar1.SelectedTab = 1;
                properties.Visible = true;
                sendsms.Visible = false;
            }

            if (!IsPostBack)
            {

                string sqlCat;
                sqlCat = "Select categories, categories_id from NL_Categories where status=1";
                // Only categories with status 1 are listed. Their rows come out as name then id,
                // which BindCat reads by position.
                DataSet dsCat = SqlHelper.ExecuteDataset(ContentUpdate.Utility.ConnString, CommandType.Text, sqlCat);

                catRepeater.DataSource = dsCat;
                catRepeater.DataBind();

                TitleLabel.InnerText = "SMS-Versand";

                // Fills the info setting and the two SMS counters, which come from SMS.AnzSMS and
                // SMS.AnzSMSThisMonth.
                InfoCodeTextBox.Text = ContentUpdate.Utility.GetSettingValue("smsinfo");

                Anz1.Text = SMS.AnzSMS().ToString();
                Anz2.Text = SMS.AnzSMSThisMonth().ToString();

            }
        }

        /// <summary>
        /// Runs per repeater item. drv[1] is the category id used to query topics flagged as SMS
        /// recipients, and drv[0] is the category name shown when such topics exist.
        /// </summary>
        protected void BindCat(object sender, RepeaterItemEventArgs e)
        {
            if ((e.Item.ItemType == ListItemType.AlternatingItem) || (e.Item.ItemType == ListItemType.Item))
            {
                Literal catLiteral = (Literal)e.Item.FindControl("CatName");

                DataRowView drv = ((DataRowView)(e.Item.DataItem));
                // hier bekommt man die daten 

                CheckBoxList TopicCheckBoxList = (CheckBoxList)e.Item.FindControl("TopicList");

                string sqlTopic = " SELECT     NL_TOPICS.topics , NL_TOPICS.topics_id, NL_TOPICS.smsrecipient" +
                                   " FROM         NL_CATEGORIES_TOPICS INNER JOIN" +
                                   " NL_TOPICS ON NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id" +
                                   " WHERE  NL_TOPICS.smsrecipient=1 and "+
                                   " (NL_CATEGORIES_TOPICS.fk_categories_id = @categoriesId)";

                DataSet dsTop = SqlHelper.ExecuteDataset(ContentUpdate.Utility.ConnString, CommandType.Text, sqlTopic,
                    new SqlParameter("@categoriesId", drv[1]));

                if (dsTop.Tables[0].Rows.Count > 0)
                {

                    catLiteral.Text = drv[0].ToString();

                    TopicCheckBoxList.DataSource = dsTop;
                    TopicCheckBoxList.DataBind();
                }
                else
                {
                    e.Item.Visible = false;
                }
            }
        }

        protected void SendButton_Click(object sender, EventArgs e)
        {
            // Text that is empty or only whitespace does nothing.
            if (smstext.Text.Trim().Length > 0)
            {
                
                Control target = Page.FindControl("catRepeater");
                List<int> topicIds = new List<int>();

                // Looks through the direct children of each repeater item for checkbox lists.
                // Every checked entry's value is parsed as an integer topic id.
                foreach (Control container in target.Controls)
                {
                    foreach (Control ctrl in container.Controls)
                    {
                        if (ctrl.GetType().IsAssignableFrom(typeof(CheckBoxList)))
                        {
                            var tl = (CheckBoxList)ctrl;
                            foreach (ListItem li in tl.Items)
                            {
                                if (li.Selected)
                                {
                                    //get selected elements of checkboxlist (in tl)

                                    topicIds.Add(int.Parse(li.Value));
                               
                                }
                            }
                        }
                    }
                }

                SMS sms = new SMS(smstext.Text, topicIds);

                // CreateSMS returns the recipient count at index 0 and the new SMS id at index 1.
                int[] ret = sms.CreateSMS();
                int anz = ret[0];
                int id = ret[1];

                // The id is kept in view state until the user confirms or cancels in the popup.
                ViewState.Add("smsid", id);

                
                MessageLabel.Text = "Das SMS wird an " + anz.ToString() + " Empfänger versendet.";
                popup.Visible = true;


            }
        }
        protected void OKButton_Click(object sender, EventArgs e)
        {
            // Sends the SMS created on the earlier postback, using the id stored by
            // SendButton_Click.
            SMS sms = new SMS(int.Parse(ViewState["smsid"].ToString()));
            sms.SendSMS();
            ViewState.Remove("smsid");
            popup.Visible = false;
            SentLabel.Text = "Das SMS wurde im System gespeichert und wird in Kürze versendet.";
          
        }
        protected void CancelButton_Click(object sender, EventArgs e)
        {
            ViewState.Remove("smsid");
            popup.Visible = false;
        }
        /// <summary>
        /// Writes the info text to the "smsinfo" row of cu_Settings, then to the in-memory settings
        /// dictionary in application state, so both copies hold the new value.
        /// </summary>
        protected void savecode_Click(object sender, EventArgs e)
        {
            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(
                ContentUpdate.Utility.ConnString, 
                CommandType.Text, 
                "Update cu_Settings SET cu_value=@value where cu_key = 'smsinfo'",
                new SqlParameter("@value", InfoCodeTextBox.Text));

            // Update Application Cache
            Dictionary<string, string> dic = (Dictionary<string, string>)Application["CUSettings"];
            dic["smsinfo"] = InfoCodeTextBox.Text;
            Application["CUSettings"] = dic;
            

        }  
        #endregion

    }
}
