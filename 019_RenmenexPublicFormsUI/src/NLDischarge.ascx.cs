/*
 * Runs the newsletter unsubscribe step for one contact and chooses one of two MultiView views on
 * each load. Page_Load loads label sets by form label and language. It then prepares either the
 * per-topic view (index 1), rebuilding the selected topic and language ids from posted form values
 * into CatTopicID and languageCheckedList, or the unsubscribe-all view (index 0). ASP.NET runs
 * Page_Load before click handlers, so SaveButton_Click and the discharge buttons rely on that
 * state. The parent page must set FormLang, FormLabel, NLDeliveryID and ContactID before the
 * control loads.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.Contact.UI.Controls;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// The confirmation page of the discharge form. Shows a "thank you" message
    /// </summary>
    public partial class NLDischarge : System.Web.UI.UserControl
    {
        /// <summary>
        /// Instance of ContentUpdate.Field, used to load texts from database
        /// </summary>
        protected Renmenex.ContentUpdate.Field CULabelling;

        /// <summary>
        /// Instance of Contact.CategoriesTopics, used to load topics to be unsubscribed from database
        /// </summary>
        protected Renmenex.Contact.CategoriesTopics CUCategories;

        /// <summary>
        /// Instance of Contact.CategoriesTopicsInOutInfos, used to load topics to be unsubscribed from database
        /// </summary>
        protected Renmenex.Contact.CategoriesTopicsInOutInfos CUUnsubscribeTopics;

        /// <summary>
        /// Instance of Utility
        /// </summary>
        private Utility Utility = new Utility();

        /// <summary>
        /// Instance of UtilityCheck
        /// </summary>
        private UtilityCheck UtilityCheck = new UtilityCheck();

        /// <summary>
        /// language code, will be set by the parent page
        /// </summary>
        public int FormLang;

        /// <summary>
        /// label of the newsletter form, will be set by the parent page
        /// </summary>
        public string FormLabel;

        /// <summary>
        /// ID of the newsletter delivery, will be set by the parent page.
        /// </summary>
        /// <remarks>
        /// "0" or empty, if the newsletter is not being sent as a delivery
        /// </remarks>
        public string NLDeliveryID;

        /// <summary>
        /// ID of the notification delivery, will be set by the parent page
        /// </summary>
        /// <remarks>
        /// "0" or empty, if the newsletter is not being sent as a delivery
        /// </remarks>
        public string NotificationDeliveryID;

        /// <summary>
        /// ID of the contact, will be set by the parent page
        /// </summary>
        public string ContactID;

        /// <summary>
        /// The "thanks" page (p=3) to redirect to (if defined then URL, else default URL)
        /// </summary>
        protected string ThanksURL;

        /// <summary>
        /// The form in given language
        /// </summary>
        protected string LangFormName;

        /// <summary>
        /// Shared between Page_Load, which hands it languageCheckedList, and SaveButton_Click,
        /// which calls saveCategoriesContact and LanguagesInTopic on it.
        /// </summary>
        private PublicCategories PublicCategories = new PublicCategories();
        /// <summary>
        /// Loaded with ContactID in the unsubscribe-all branch of Page_Load and again in
        /// DischargeOKButton_Click before its status is updated.
        /// </summary>
        private Renmenex.Contact.Contact Contact = new Renmenex.Contact.Contact();
        /// <summary>
        /// Comma-wrapped list of selected topic ids, for example ",3,12,", so a whole id can be
        /// matched with IndexOf("," + id + ","). Filled from the posted form in Page_Load and
        /// extended by GetCheckedValue.
        /// </summary>
        private string CatTopicID = "";

        // dictionary of languages, holds the values for the checkboxes of each different topic.
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();
        /// <summary>
        /// Sets the text labels (defaults and language dependant)
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Labels are loaded only when the control is shown, so a hidden control also skips the
            // delivery click logging.
            if (Visible)
            {
                CULabelling = new ContentUpdate.Field();
                DischargeView.ActiveViewIndex = 0;
                CULabelling.LanguageCode = FormLang;
                // When the delivery id passes the check, a click on the unsubscribe link is logged
                // with code "-13". The "Unsubscribe" text from the common label set is used as the
                // click label.
                if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
                {
                    CULabelling.LoadByName("nl_common_A_" + FormLabel);
                    // The click is logged only on the first request, so postbacks from the buttons
                    // do not count it again.
                    if (!Page.IsPostBack)
                    {
                        Utility.SaveDeliveryClick(NLDeliveryID, "-13", ContactID, "103", CULabelling.Fields["Unsubscribe"].Value, Utility.IsAdminClick(Request));
                    }
                }
                // Fields read after each LoadByName come from the set just loaded by that name, so
                // the order of loads and reads matters throughout this control.
                CULabelling.LoadByName("nl_discharge_A_" + FormLabel);
                TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
                TextLabel.Visible = !string.IsNullOrEmpty(TextLabel.InnerHtml);

                // special case for discharge delete topics.
                bool dischargeTopics = true;
                // The label setting DischargeType "2" selects the per-topic view. The query
                // parameter p can still override it below.
                dischargeTopics = CULabelling.Fields["DischargeType"].Properties["Value"].Value == "2" ;
                // p defaults to "1". For example, p=6 always gives the topic view, p=7 always
                // gives the unsubscribe-all view, and any other value keeps the DischargeType
                // choice.
                string query = Utility.GetQueryString("p", "1");
                if (query == "6")
                    dischargeTopics = true;

                if (query == "7")
                    dischargeTopics = false;

                if (dischargeTopics)
                {
                    DischargeView.ActiveViewIndex = 1;
                    ObjCategories1.Visible = true;
                    //discharge by categories page 
                    CULabelling.LoadByName("nl_discharge_D_" + FormLabel);
                    SaveButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);
                    SaveButton.ToolTip = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);

                    CancelButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CancelButton"].Value, true);
                    CancelButton.ToolTip = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CancelButton"].Value, true);

                    // trying to save all in-checkboxes from every page.
                    CatTopicID = Utility.GetFormRequest("CatTopicID", "");
                    // LangFormName holds the names of the per-language form controls in the form
                    // "[name][name]". GetCheckedValue parses it.
                    LangFormName = Utility.GetFormRequest("LangFormName", "");
                    // Must run after CatTopicID and LangFormName are read, because it normalises
                    // and extends CatTopicID from the posted controls.
                    GetCheckedValue();
                    // The dictionary is handed over before InitCategories so the categories state
                    // can see the language choices posted on this request.
                    PublicCategories.LanguageCheckedList = languageCheckedList;
                    InitCategories();
                }
                else
                {
                    //discharge all page
                    DischargeView.ActiveViewIndex = 0;
                    // The contact is loaded here so DischargeOKButton_Click can later update a
                    // loaded contact.
                    Contact.Load(ContactID);
                    CULabelling.LoadByName("nl_discharge_B_" + FormLabel);
                    CategoriesInfoLabel.InnerHtml = CULabelling.Fields["CategoriesInfoLabel"].Value;
                    NewsletterInfoLabel.InnerHtml = CULabelling.Fields["NewsletterInfoLabel"].Value;
                    CategoriesButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CategoriesButton"].Value, true);
                    NewsletterButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["NewsletterButton"].Value, true);

                    CULabelling.LoadByName("nl_discharge_C_" + FormLabel);
                    DischargeTitleLabel.InnerHtml = CULabelling.Fields["DischargeTitleLabel"].Value;
                    DischargeQuestionLabel.InnerHtml = CULabelling.Fields["DischargeQuestionLabel"].Value;
                    DischargeOKButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["DischargeOKButton"].Value, true);
                    DischargeNOKButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["DischargeNOKButton"].Value, true);
                    // An empty ThanksURL label falls back to the default thanks page. For example,
                    // FormLabel "abc" and FormLang 2 give "nltnk.aspx?fi=abc&ln=2".
                    if (CULabelling.Fields["ThanksURL"].Value != "")
                    {
                        ThanksURL = CULabelling.Fields["ThanksURL"].Value;
                    }
                    else
                    {
                        ThanksURL = "nltnk.aspx?fi=" + FormLabel + "&ln=" + FormLang.ToString();
                    }
                    // Starts with the choice buttons shown and the confirmation panel hidden.
                    // NewsletterButton_Click later switches this.
                    setVisible(true);
                }

                // modify for discharge mail link
                if (query == "7")
                {
                    // This runs after setVisible, so for p=7 the categories text and button stay
                    // hidden whatever CategoriesVisible says.
                    CategoriesInfoLabel.Visible = false;
                    CategoriesButton.Visible = false;
                }

            }
        }
        /// <summary>
        /// Loads the topics the contact has been unsubscribed from
        /// </summary>
        protected void InitCategories()
        {
            // Contact, form and language are assigned before ObjCategories1.InitCategories is
            // called. DisabledUnChecked is set to true on every call.
            ObjCategories1.ContactID = ContactID;
            ObjCategories1.FormLabel = FormLabel;
            ObjCategories1.FormLang = FormLang;
            ObjCategories1.DisabledUnChecked = true;
            ObjCategories1.InitCategories();

        }

        protected void SaveButton_Click(object sender, EventArgs e)
        {
            // The form id is resolved from the delivery id and is stored with each unsubscribe row
            // written below.
            string FormID = ReusableQueriesForControls.GetFormID("0", NLDeliveryID);
            // 1. Save new "old" status
            // save values of checkboxlist for before and after(no pagechanged value)

            System.Data.DataTable languagebeforesave = null;
            // Snapshot of the contact's checked topic and language pairs before saving. It is used
            // for both the language re-check and the change comparison. The single parameter array
            // carries the contact id to every query in this handler.
            string qry = "SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] " +
                          "FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] " +
                          "WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            System.Data.SqlClient.SqlParameter[] param = { new System.Data.SqlClient.SqlParameter("@contact_id", ContactID) };


            // If the query returns no table, an empty DataTable stands in so the loops and
            // comparisons below still have a table to work with.
            System.Data.DataSet dslanguagesbeforesave = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Renmenex.Contact.DBTools.DSN, System.Data.CommandType.Text, qry, param);
            if (dslanguagesbeforesave.Tables.Count > 0)
                languagebeforesave = dslanguagesbeforesave.Tables[0];
            else
                languagebeforesave = new System.Data.DataTable();


            System.Data.DataTable topicsbeforesave = null;
            // Snapshot of the contact's checked topics before saving.
            qry = "SELECT [fk_categories_topics_id] " +
                          "FROM [NL_CONTACT_CATEGORIES_TOPICS] " +
                          "WHERE [checked]=1 AND [fk_contact_id]=@contact_id";

            System.Data.DataSet dstopicsbeforesave = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Renmenex.Contact.DBTools.DSN, System.Data.CommandType.Text, qry, param);
            if (dstopicsbeforesave.Tables.Count > 0)
                topicsbeforesave = dstopicsbeforesave.Tables[0];
            else
                topicsbeforesave = new System.Data.DataTable();

            // These start as empty tables, so a query that returns no table still leaves an empty
            // table to compare.
            System.Data.DataTable languagebeforesaveCheckclick = new System.Data.DataTable();
            System.Data.DataTable languageaftersaveCheckclick = new System.Data.DataTable();

            System.Data.DataTable topicsbeforesaveCheckclick = new System.Data.DataTable();
            System.Data.DataTable topicsaftersaveCheckclick = new System.Data.DataTable();

            // The before-language set reuses the table already fetched above instead of querying
            // again.
            languagebeforesaveCheckclick = languagebeforesave;
            qry = "SELECT [fk_categories_topics_id] " +
                          "FROM [NL_CONTACT_CATEGORIES_TOPICS] " +
                          "WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            // The topic set is fetched a second time into its own variable for the before/after
            // comparison.
            dslanguagesbeforesave = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Renmenex.Contact.DBTools.DSN, System.Data.CommandType.Text, qry, param);
            if (dslanguagesbeforesave.Tables.Count > 0)
                topicsbeforesaveCheckclick = dslanguagesbeforesave.Tables[0];




            //save
            PublicCategories.saveCategoriesContact(FormLabel, CatTopicID, ContactID, NLDeliveryID, FormID, 0);




            //compare selected topics to one topics, recheck selected topics
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1" )
            {
                // Runs only when the "individualTopicLanguage" setting is "1". Each previously
                // checked pair is tested against the languages the topic now offers.
                if (languagebeforesave != null)
                {
                    foreach (System.Data.DataRow dr in languagebeforesave.Rows)
                    {
                        string topicid = dr["fk_categories_topics_id"].ToString();
                        string languageid = dr["fk_CUB_Languages_Id"].ToString();


                        // When a pair's language is no longer returned by LanguagesInTopic for
                        // that topic, the pair is recorded as unsubscribed. The record has
                        // delivery 0, status 1 and this form id, and the pair is then unchecked
                        // with its status reset to 0.
                        string[] languages = PublicCategories.LanguagesInTopic(topicid);
                        if (Array.IndexOf<string>(languages, languageid) < 0)
                        {
                            string edit = "Insert into NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_CUB_Languages_Id) values (@topic_id , @contact_id ,0, 1, @form_id,@language_id) ";
                            edit += " Update NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES Set checked=0, status=0 Where fk_contact_id = @contact_id  AND fk_categories_topics_id =  @topic_id AND fk_CUB_Languages_Id = @language_id";
                            System.Data.SqlClient.SqlParameter[] editParam = {
                                new System.Data.SqlClient.SqlParameter("@topic_id", topicid),
                                new System.Data.SqlClient.SqlParameter("@contact_id", ContactID),
                                new System.Data.SqlClient.SqlParameter("@form_id", FormID),
                                new System.Data.SqlClient.SqlParameter("@language_id", languageid) };
                            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Renmenex.Contact.DBTools.DSN, System.Data.CommandType.Text, edit, editParam);
                        }
                    }
                }
            }



            //loging for newsletter update=delivery_id=-14
            if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
            {
                // Logs the update with code "-14", only when the delivery id passes the check.
                Utility.SaveDeliveryChangeCount(NLDeliveryID, "-14", ContactID);
            }


            //fill in message label for debuging before changing view
            InitThanks();

            //sending categories(old and new) to post class incase of changed
            qry = "SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] " +
                          "FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] " +
                          "WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            // After-save snapshots are taken the same way as the before-save ones so the two pairs
            // can be compared.
            dslanguagesbeforesave = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Renmenex.Contact.DBTools.DSN, System.Data.CommandType.Text, qry, param);
            if (dslanguagesbeforesave.Tables.Count > 0)
                languageaftersaveCheckclick = dslanguagesbeforesave.Tables[0];

            qry = "SELECT [fk_categories_topics_id] " +
                          "FROM [NL_CONTACT_CATEGORIES_TOPICS] " +
                          "WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            dstopicsbeforesave = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Renmenex.Contact.DBTools.DSN, System.Data.CommandType.Text, qry, param);
            if (dstopicsbeforesave.Tables.Count > 0)
                topicsaftersaveCheckclick = dstopicsbeforesave.Tables[0];

            // If CompareDataTable does not report either pair as equal, the contact is reloaded
            // and ChangeCategory is called. No change means no call.
            if (!ContentUpdate.UtilCommon.CompareDataTable(topicsbeforesaveCheckclick, topicsaftersaveCheckclick) || !ContentUpdate.UtilCommon.CompareDataTable(languagebeforesaveCheckclick, languageaftersaveCheckclick))
            {
                Renmenex.Contact.Contact CUcontact = new Renmenex.Contact.Contact();
                CUcontact.Load(ContactID);
                CUcontact.ChangeCategory();

            }
        }

        /// <summary>
        /// Loads the "thank you" message in the current language
        /// </summary>
        protected void InitThanks()
        {
            // The thanks text comes from the same label set as the Save and Cancel buttons.
            CULabelling.LoadByName("nl_discharge_D_" + FormLabel);
            MessageLabel.InnerHtml = CULabelling.Fields["InformationLabel"].Value;

            if (NLDeliveryID != "0" && NLDeliveryID != String.Empty)
            {
                // Built only for a real delivery id. A non-numeric ContactID or NLDeliveryID makes
                // Convert.ToInt32 throw a FormatException.
                CUUnsubscribeTopics = new CategoriesTopicsInOutInfos(Convert.ToInt32(ContactID), Convert.ToInt32(NLDeliveryID), FormLang);
            }
            // Clone copies only the schema, so dt collects the rows to list that are still checked
            // but were not chosen in this request.
            System.Data.DataTable dt = ObjCategories1.CurrentVisibleCatTopic.Clone();
            foreach (System.Data.DataRow dr in ObjCategories1.CurrentVisibleCatTopic.Rows)
            {
                // A topic without individual languages is listed when its "checked" value is
                // "true" (any case) and its id is missing from CatTopicID.
                if (dr["individuallanguage"].ToString().Equals("false", StringComparison.OrdinalIgnoreCase))
                {
                    if (dr["checked"].ToString().Equals("true", StringComparison.OrdinalIgnoreCase))
                    {
                        if (CatTopicID.IndexOf("," + dr["categories_topics_id"].ToString() + ",") < 0)
                            dt.ImportRow(dr);
                    }
                }
                else
                {
                    if (dr["checked"].ToString().Equals("true", StringComparison.OrdinalIgnoreCase))
                    {
                        // A topic with individual languages is listed when it has no entry in
                        // languageCheckedList. It is also listed when its languageid is missing
                        // from that entry. For example, an entry "1,3" gives ",1,3,", so language
                        // 2 is listed and language 3 is not.
                        if (languageCheckedList.ContainsKey(dr["categories_topics_id"].ToString()))
                        {
                            string saveTop = "," + languageCheckedList[dr["categories_topics_id"].ToString()] + ",";
                            if (saveTop.IndexOf("," + dr["languageid"].ToString() + ",") < 0)
                                dt.ImportRow(dr);

                        }
                        else { dt.ImportRow(dr); }
                    }
                }
            }

            // The message block and rendered list are shown only when at least one row was
            // collected. Otherwise both are hidden and the literal is cleared.
            if (dt.Rows.Count > 0)
            {
                MessageInfo.Visible = true;
                MessageLabel.Visible = true;
                CheckOutList.Text = Renmenex.PublicForms.UI.Utility.RenderList(dt);
            }
            else
            {
                MessageInfo.Visible = false;
                MessageLabel.Visible = false;
                CheckOutList.Text = string.Empty;
            }

            // Runs after the list is built, so CurrentVisibleCatTopic was read before the control
            // was initialised again.
            InitCategories();
        }

        protected void CancelButton_Click(object sender, EventArgs e)
        {
            // Reloads the same URL as a fresh GET, dropping the checkbox changes posted with this
            // request.
            Response.Redirect(Request.Url.AbsoluteUri);
        }

        /// <summary>
        /// back to categories
        /// </summary>
        protected void CategoriesButton_Click(object sender, EventArgs e)
        {
            // Switches the page parameter from 3 or 7 to 2 by plain text replacement. For example,
            // "...?p=7&fi=x" becomes "...?p=2&fi=x".
            string link = Request.Url.AbsoluteUri.Replace("p=3", "p=2");
            link = link.Replace("p=7", "p=2");
            Response.Redirect(link);
        }
        /// <summary>
        /// unsubscribe all form category discharge
        /// </summary>
        protected void NewsletterButton_Click(object sender, EventArgs e)
        {
            // Hides the choice buttons and shows the panel asking for confirmation of the full
            // unsubscribe.
            setVisible(false);
            DischargePanel.Visible = true;
        }

        protected void DischargeOKButton_Click(object sender, EventArgs e)
        {
            // Uses ContactID again because Page_Load already loaded this instance on the same
            // postback. The status is set to "9" and saved.
            Contact.Load(ContactID);
            Contact.ContactStatus = "9";
            Contact.Update();

            if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
            {
                // The change is counted with code "-13", the same code used for the click in
                // Page_Load, only when the delivery id passes the check.
                Utility.SaveDeliveryChangeCount(NLDeliveryID, "-13", ContactID);
            }

            // ThanksURL was set by Page_Load in the unsubscribe-all branch on this same postback.
            Response.Redirect(ThanksURL);
        }

        protected void DischargeNOKButton_Click(object sender, EventArgs e)
        {
            // Cancels the confirmation by restoring the buttons and hiding the panel.
            setVisible(true);
        }

        /// <summary>
        /// When flag is true the buttons are shown and the confirmation panel is hidden; false does
        /// the reverse. When the common label CategoriesVisible is not "1", the categories text and
        /// button are hidden whatever the flag is.
        /// </summary>
        private void setVisible(bool flag)
        {
            CULabelling.LoadByName("nl_common_B_" + FormLabel);
            if (CULabelling.Fields["CategoriesVisible"].Value != "1")
            {
                CategoriesInfoLabel.Visible = false;
                CategoriesButton.Visible = false;
            }
            else
            {
                CategoriesButton.Visible = flag;
            }
            NewsletterButton.Visible = flag;

            if (flag)
            {
                DischargePanel.Visible = false;
            }
            else
            {
                DischargePanel.Visible = true;
            }
        }

        /// <summary>
        /// Reads each control named in LangFormName and updates CatTopicID and languageCheckedList.
        /// The topic id is the text before the first underscore of the control name.
        /// </summary>
        private void GetCheckedValue()
        {
            // For example, "[12_a][15_b]" splits on "]" into "[12_a" and "[15_b", and removing "["
            // gives the names "12_a" and "15_b".
            string[] formControls = LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            // Wraps CatTopicID in commas so whole ids can be matched. For example, "3,5" becomes
            // ",3,5," and an empty value becomes ",".
            if (!CatTopicID.EndsWith(",")) CatTopicID += ",";
            if (!CatTopicID.StartsWith(",")) CatTopicID = "," + CatTopicID;
            foreach (string x in formControls)
            {
                string formControlName = x.Replace("[", "");
                string formControlValue = Utility.GetFormRequest(formControlName, "");
                string[] parts = formControlName.Split('_');
                // A non-empty value adds the topic id once and stores the value for that topic. A
                // later control for the same topic replaces an earlier value, because the key is
                // removed before Add.
                if (formControlValue != string.Empty)
                {
                    if (CatTopicID.IndexOf("," + parts[0] + ",") < 0)
                        CatTopicID = CatTopicID + parts[0] + ",";

                    if (languageCheckedList.ContainsKey(parts[0]))
                        languageCheckedList.Remove(parts[0]);

                    languageCheckedList.Add(parts[0], formControlValue);
                }
                else
                {
                    // An empty value removes the topic id only when no control for that topic has
                    // stored a value. For example, ",3,12," loses 12 and becomes ",3,".
                    if (CatTopicID.IndexOf("," + parts[0] + ",") >= 0 && !languageCheckedList.ContainsKey(parts[0]))
                        CatTopicID = CatTopicID.Replace("," + parts[0] + ",", ",");
                }
            }
        }
    }
}
