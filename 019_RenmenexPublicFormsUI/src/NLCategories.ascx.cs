/*
 * Runs a newsletter category subscription form as an ASP.NET user control. The hosting page sets
 * the public fields before load. Page_Load then fills labels from the content labelling, merges
 * the posted topic ids and per-topic language choices into CatTopicID and languageCheckedList, and
 * configures the ObjCategories1 child control. On save, SaveButton_Click compares the visible
 * topic rows against that posted selection to build check-in and check-out lists, and may redirect
 * to complete missing contact data. It then persists the selection, unsubscribes languages no
 * longer offered, sends per-topic notification mails and flags the contact when the stored
 * selection changed.
 */
using Renmenex.Contact;
using DBTools = Renmenex.Contact.DBTools;
using SendMessage = Renmenex.MessageHandler.SendMessage;
using Renmenex.ContentUpdate;
using Renmenex.MessageHandler;
using Renmenex.PublicForms.UI;
using Microsoft.ApplicationBlocks.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;
using System.Text;
using System.Web;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Shared state flows between handlers through fields: Page_Load must run before
    /// SaveButton_Click so that CULabelling, CatTopicID and languageCheckedList are filled;
    /// IsSelectedCategoryTopic sets CurrentSendEmailCatTopicId, which getFieldLabelAndValue later
    /// reads.
    /// </summary>
    public class NLCategories : System.Web.UI.UserControl
    {
        #region  Declaration of variables

        /// <summary>
        /// Built in SaveButton_Click only when NLDeliveryID is neither "0" nor empty; otherwise
        /// these stay null.
        /// </summary>
        protected CategoriesTopicsInOutInfos CUUnsubscribeTopics;
        protected CategoriesTopicsInOutInfos CUSubscribeTopics;

        /// <summary>
        /// Reloaded by LoadByName several times in one request, so Fields reflects whichever
        /// labelling set was loaded last.
        /// </summary>
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.Contact.Contact Contact;
        protected Renmenex.Contact.Labelling DBLabelling;
        protected Renmenex.Contact.Formfield Formfield;
        /// <summary>
        /// Refilled by getInputData for the form given by FormLabel.
        /// </summary>
        protected DataSet DSVisibleFields;

        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        protected Renmenex.MessageHandler.SendMessage SendMessage = new SendMessage();
        protected Address Address = new Address();

        private PublicCategories PublicCategories = new PublicCategories();
        /// <summary>
        /// Selected topic ids as a comma-wrapped list such as ",3,7,", so one topic can be tested
        /// with IndexOf(",7,") without matching 17 or 70.
        /// </summary>
        protected string CatTopicID = string.Empty;

        //values will be passed from the webpage( NLCategories.aspx )
        public bool bUseSession = false;
        
        /// <summary>
        /// show text or right side title
        /// </summary>
        public int iShowText = 0;
        /// <summary>
        /// Passed as the language code to labelling, notification objects and the subscription
        /// lookups.
        /// </summary>
        public int FormLang;
        /// <summary>
        /// Treated as the form id: it is parsed with Int32.Parse and used as fk_form_id, fk_obj_id
        /// and the fi URL value, and it is also appended to labelling names.
        /// </summary>
        public string  FormLabel;
        public string NLDeliveryID;
        public string NotificationDeliveryID;
        public string ContactID;

        /// <summary>
        /// Posted list of per-language checkbox names in the form "[12_1][12_2]", split apart by
        /// GetCheckedValue.
        /// </summary>
        protected string LangFormName;

        /// <summary>
        /// Rows newly checked in this save; also the source for the notification mails and the
        /// categories text in their body.
        /// </summary>
        private DataTable SubscribedTable;
        private DataTable NewOnlySubscribedTable;
        private DataTable UnSubscribeTable;
        /// <summary>
        /// Maps a topic id to the language value posted for it; handed to PublicCategories in
        /// Page_Load and read again in SaveButton_Click.
        /// </summary>
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();

        /// <summary>
        /// Id of the topic whose notification is being built, or empty when the categories text
        /// should list every subscribed topic.
        /// </summary>
        private string CurrentSendEmailCatTopicId = string.Empty;

        private bool FlexibleField = false;
        private string MandatoryFormFields = string.Empty;
        /// <summary>
        /// Topic ids that require complete contact data; set by InitMandatoryValues before
        /// IsBigValidation reads it.
        /// </summary>
        private string[] CatSaveMandatoryFormField;

        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TextLabel;
        protected System.Web.UI.WebControls.Panel MessageInfo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl CheckInLabel;
        protected System.Web.UI.WebControls.Literal CheckInList;
        protected System.Web.UI.HtmlControls.HtmlGenericControl CheckOutLabel;
        protected System.Web.UI.WebControls.Literal CheckOutList;
        protected Renmenex.Contact.UI.Controls.ObjCategories ObjCategories1;
        protected System.Web.UI.WebControls.Button SaveButton;
        protected System.Web.UI.WebControls.Button CancelButton;
        protected System.Web.UI.WebControls.Literal ltJsFunctionCheckParent;

        #endregion


        /// <summary>
        /// Nothing is initialised while the control is hidden, so SaveButton_Click relies on the
        /// control being visible.
        /// </summary>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            if (this.Visible)
            {
                CULabelling = new Renmenex.ContentUpdate.Field();
                CULabelling.LanguageCode =FormLang;
                Formfield = new Renmenex.Contact.Formfield();
                DBLabelling = new Renmenex.Contact.Labelling(FormLang.ToString());

                // Delivery click tracking is recorded only on the first GET, not on postbacks, so
                // each save does not count as a new click.
                if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
                {
                    CULabelling.LoadByName("nl_common_A_" + FormLabel);
                    if (!Page.IsPostBack)
                        Utility.SaveDeliveryClick(NLDeliveryID, "-14", ContactID, "104", CULabelling.Fields["Categories"].Value, Renmenex.PublicForms.UI.Utility.IsAdminClick( Request));
                }

                // iShowText 0 shows the intro text, 1 hides it and shows a right-hand title with
                // the informationRight style, and any other value hides both.
                CULabelling.LoadByName("nl_categories_A_" + FormLabel);

                if( iShowText == 0)
                    TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
                else if (1 == iShowText)
                {
                    TextLabel.InnerHtml = "";

                    //set css for viewstate information
                    MessageInfo.CssClass = "informationRight";
                    TitleLabel.InnerHtml = "<h3 class=\"CategoriesRight\">" + CULabelling.Fields["TitleLabel"].Value + "</h3>";
                    TitleLabel.Visible = true;
                }
                else TextLabel.InnerHtml = "";

                TextLabel.Visible = !string.IsNullOrEmpty(TextLabel.InnerHtml);
 
                // This labelling set stays loaded afterwards, so InitCategories reads its
                // "Disabled" field.
                CULabelling.LoadByName("nl_categories_B_" + FormLabel);

                CheckInLabel.InnerHtml = CULabelling.Fields["InformationCheckInLabel"].Value;
                CheckOutLabel.InnerHtml = CULabelling.Fields["InformationCheckOutLabel"].Value;

                SaveButton.Text = CULabelling.Fields["SaveButton"].Value.EditorReplaceUmlaut(true);
                SaveButton.ToolTip = CULabelling.Fields["SaveButton"].Value.EditorReplaceUmlaut(true);

                CancelButton.Text = CULabelling.Fields["CancelButton"].Value.EditorReplaceUmlaut(true);
                CancelButton.ToolTip = CULabelling.Fields["CancelButton"].Value.EditorReplaceUmlaut(true);

                // Load old check category
                CatTopicID = Utility.GetFormRequest("CatTopicID", "");

                LangFormName = Utility.GetFormRequest("LangFormName", "");

                // Must come before the property assignment below and before InitCategories,
                // because it rewrites CatTopicID and fills languageCheckedList.
                GetCheckedValue();
                PublicCategories.LanguageCheckedList = languageCheckedList;                              
               
                JavascriptFunction();

                InitCategories();

                MessageInfo.Visible = false;

            }
        }

        //---------------------------------------------------------------------------------
        // set properties to public_categories object
        public void InitCategories()
        {
            // CatTopicID is already comma-wrapped at this point; the child control receives it
            // unchanged.
            ObjCategories1.CatTopicsID = CatTopicID;
            ObjCategories1.bUseSession = bUseSession;
            ObjCategories1.ContactID = ContactID;
            ObjCategories1.FormLabel = FormLabel;
            ObjCategories1.FormLang = FormLang;

            // if the checkboxes of the formfield should be disabled? - there will be fix values in database
            if ( CULabelling.Fields["Disabled"].Value != string.Empty )
            {
                ObjCategories1.DisabledChecked = true;
            }

            ObjCategories1.InitCategories();
        }
        //---------------------------------------------------------------------------------
        //validation for mandatory categorie
        private bool IsBigValidation()
        {
            // Fills CatSaveMandatoryFormField, which the loop below depends on.
            InitMandatoryValues();

            // array of selected categories 
            var mandatoryFormField = new string[0];
            // With no posted selection, the contact's stored checked topics are used instead.
            if (CatTopicID == string.Empty )
            {
                List<SqlParameter> paramList = new List<SqlParameter>();
                paramList.Add(new SqlParameter("@ContactID", ContactID));
                var queryString = "select fk_categories_topics_id from NL_CONTACT_CATEGORIES_TOPICS where fk_contact_id = @ContactID AND Checked = 1";
                DataSet ds = DB.GetDataset(queryString, paramList.ToArray());
                if (ds.Tables.Count > 0) 
                 mandatoryFormField = Array.ConvertAll(ds.Tables[0].Select(), row => row["fk_categories_topics_id"].ToString());

            }
            else
                mandatoryFormField = CatTopicID.Split(new char[] {','}, StringSplitOptions.RemoveEmptyEntries);

            foreach (var formField in CatSaveMandatoryFormField)
            {
                // check exist or not
                if (Array.IndexOf(mandatoryFormField, formField) >= 0)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Returns false when no contact row is found or when any of surname, firstname, address_1,
        /// postalcode, city or email is empty; fk_salutation_id is selected but not tested. A
        /// database NULL becomes "" through ToString, so it also counts as empty.
        /// </summary>
        private bool CheckValuesInDB()
        {
            bool check = true;
             List<SqlParameter> paramList = new List<SqlParameter>();
             paramList.Add(new SqlParameter("@ContactID", ContactID));
                var queryString = @"SELECT fk_salutation_id, surname, firstname, address_1, postalcode, city, email
                                FROM NL_CONTACT
                                WHERE contact_id = @ContactID ";
                DataSet ds = DB.GetDataset(queryString, paramList.ToArray());
                if (ds.Tables[0].Rows.Count > 0) 
                 {
                    foreach (DataRow row in ds.Tables[0].Rows)
                    {
                        string surname = row["surname"].ToString();
                        if (!(surname.Length > 0)) check=false;
                        string firstname = row["firstname"].ToString();
                        if (!(firstname.Length > 0)) check=false;
                        string address = row["address_1"].ToString();
                        if (!(address.Length > 0)) check=false;
                        string postalcode = row["postalcode"].ToString();
                        if (!(postalcode.Length > 0)) check=false;
                        string city = row["city"].ToString();
                        if (!(city.Length > 0)) check=false;
                        string email = row["email"].ToString();
                        if (!(email.Length > 0)) check=false;;
                    }
                }
                else check=false;

            return check;
        }




        //---------------------------------------------------------------------------------
        //save checked categories or categories_topics
        public void SaveButton_Click(object sender, System.EventArgs e)
        {
            // Clone copies only the schema, so both tables start empty but can take ImportRow
            // copies of the visible rows.
            SubscribedTable = ObjCategories1.CurrentVisibleCatTopic.Clone();
            UnSubscribeTable = ObjCategories1.CurrentVisibleCatTopic.Clone();

            // The "checked" column holds the stored state, and CatTopicID or languageCheckedList
            // holds the posted one. A row goes to UnSubscribeTable when it is stored checked but
            // not posted, and to SubscribedTable when it is posted but not stored.
            foreach (DataRow row in ObjCategories1.CurrentVisibleCatTopic.Rows)
            {
                // Example for a plain topic with CatTopicID ",3,7,": a checked row 5 is
                // unsubscribed, an unchecked row 7 is subscribed, and a checked row 3 stays in
                // neither table.
                if (row["individuallanguage"].ToString().Equals("false", System.StringComparison.OrdinalIgnoreCase))
                {
                    if (row["checked"].ToString().Equals("true", System.StringComparison.OrdinalIgnoreCase))
                    {
                        if (CatTopicID.IndexOf("," + row["categories_topics_id"].ToString() + ",") < 0)
                            UnSubscribeTable.ImportRow(row);
                    }
                    else
                    {
                        if (CatTopicID.IndexOf("," + row["categories_topics_id"].ToString() + ",") >= 0)
                            SubscribedTable.ImportRow(row);
                    }
                }
                else
                {
                    // Language rows are judged per language. With languageCheckedList["12"] =
                    // "1,3", an unchecked row for language 3 is subscribed and a checked row for
                    // language 2 is unsubscribed; a checked row whose topic has no entry at all is
                    // unsubscribed.
                    if (row["checked"].ToString().Equals("true", System.StringComparison.OrdinalIgnoreCase))
                    {
                        if (languageCheckedList.ContainsKey(row["categories_topics_id"].ToString()))
                        {
                            var tmpLangStr = "," + languageCheckedList[row["categories_topics_id"].ToString()] + ",";
                            if (tmpLangStr.IndexOf("," + row["languageid"].ToString() + ",") < 0)
                                UnSubscribeTable.ImportRow(row);
                         }
                        else
                        {
                            UnSubscribeTable.ImportRow(row);
                        }
                    }
                    else
                    {
                        if (languageCheckedList.ContainsKey(row["categories_topics_id"].ToString()))
                        {
                            var tmpLangStr = "," + languageCheckedList[row["categories_topics_id"].ToString()] + ",";
                            if (tmpLangStr.IndexOf("," + row["languageid"].ToString() + ",") >= 0)
                                SubscribedTable.ImportRow(row);
                        }
                    }
                }
            }

            //check mandatory categorie
            bool check = IsBigValidation();

            // The redirect only happens when a mandatory topic is selected and the stored contact
            // data is incomplete.
            if (check || iShowText == 1)
            {
                //check categorie checked
                if (check)
                {
                    //check mandatory fileld values stored in DB
                    if (!CheckValuesInDB())
                    {
                        string parm_co = Request.QueryString["co"];
                        string parm_ci = Request.QueryString["ci"];
                        string parm_nd = Request.QueryString["nd"];
                        string parm_fi = Request.QueryString["fi"];
                        
                        string url = Request.Url.AbsoluteUri;
                        // Rebuilds the query string from co, ci, nd and fi only, dropping any
                        // other parameters, and appends p=10.
                        url = url.Substring(0, url.IndexOf("?"))+"?";
                        if(parm_co != null)url = url + "co=" + parm_co +"&";
                        if(parm_ci != null)url = url + "ci=" + parm_ci +"&";
                        if(parm_nd != null)url = url + "nd=" + parm_nd +"&";
                        if(parm_fi != null)url = url + "fi=" + parm_fi +"&";
                        url+="p=10";
                            List<string> SelectList = new List<string>();
                            var selected_values = new string[0];
                            selected_values = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                            foreach (var value in selected_values) SelectList.Add(value);
                        // The selection is kept in Session["selection"] as a list of topic ids for
                        // the page reached by the redirect; Response.Redirect(string) ends the
                        // current request, so nothing below runs in that case.
                        Session["selection"]= SelectList;
                        Response.Redirect(url);
                    }
                }
            }

            // categories properties
            string _form_id = ReusableQueriesForControls.GetFormID("0", NLDeliveryID);

            #region language in categories_topic
            // Snapshot of checked topic languages before saving, used by the language cleanup
            // below and by the change comparison at the end.
            string queryString = @"SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            SqlParameter[] _parms = new SqlParameter[1];
            _parms[0] = new SqlParameter("@contact_id", ContactID);
            DataSet ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, queryString, _parms);
            DataTable tblLanguageCheckedItemsBeforeSave = null;
            if (ds.Tables.Count > 0) tblLanguageCheckedItemsBeforeSave = ds.Tables[0];
            else tblLanguageCheckedItemsBeforeSave = new DataTable();

            DataTable tblCompareLanguageCheckedItemsBeforeSave = new DataTable();
            DataTable tblCompareCatTopicsBeforeSave = new DataTable();

            // This is a reference assignment, so both variables point to the same DataTable.
            tblCompareLanguageCheckedItemsBeforeSave = tblLanguageCheckedItemsBeforeSave;

            queryString = @"SELECT [fk_categories_topics_id] FROM [NL_CONTACT_CATEGORIES_TOPICS] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            
            ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, queryString, _parms);
            // If no table comes back, the empty DataTable created above is kept for the
            // comparison.
            if (ds.Tables.Count > 0) tblCompareCatTopicsBeforeSave = ds.Tables[0];
            #endregion

            //Update and Save
            this.PublicCategories.saveCategoriesContact(FormLabel, CatTopicID, ContactID, NLDeliveryID, _form_id, RuleFormType.Profile);




            if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
            {
                Utility.SaveDeliveryChangeCount(NLDeliveryID, "-14", ContactID);
            }

            //------------ New Section---------------------------                
            if (NLDeliveryID != "0" && NLDeliveryID != string.Empty)
            {
                CUSubscribeTopics = new CategoriesTopicsInOutInfos(Convert.ToInt32(ContactID), FormLang);
                CUUnsubscribeTopics = new CategoriesTopicsInOutInfos(Convert.ToInt32(ContactID), Convert.ToInt32(NLDeliveryID), FormLang);
            }

            var checkInSelected = false;
            var checkOutSelected = false;
            if (SubscribedTable.Rows.Count > 0)
            {
                CheckInLabel.Visible = true;
                CheckInList.Text = SubscribedTable.RenderList();
                checkInSelected = true;
            }
            else
            {
                CheckInLabel.Visible = false;
                CheckInList.Text = string.Empty;
            }

            // With locked checkboxes no check-out list is shown, even if rows were classified as
            // unsubscribed.
            if (UnSubscribeTable.Rows.Count > 0 && !ObjCategories1.DisabledChecked)
            {
                CheckOutLabel.Visible = true;
                CheckOutList.Text = UnSubscribeTable.RenderList();
                checkOutSelected = true;
            }
            else
            {
                CheckOutLabel.Visible = false;
                CheckOutList.Text = string.Empty;
            }

            // Only topics visible on this form are cleaned up, so languages of topics shown
            // elsewhere stay untouched.
            var currentTopic = getCurrentFormCatTopics();
            #region cleanup languages for cat-topic
            // UnSubscribe from language, if the cat-topic has only single language setting
            // and the user changed the language item
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
            {
                if(tblLanguageCheckedItemsBeforeSave!= null)
                foreach (DataRow row in tblLanguageCheckedItemsBeforeSave.Rows)
                {
                    string idTopic = row["fk_categories_topics_id"].ToString();
                    string idLanguage = row["fk_CUB_Languages_Id"].ToString();

                    string[] availableLangTopics = PublicCategories.LanguagesInTopic(idTopic);


                    if (!currentTopic.Contains(idTopic))
                        continue;

                    if (Array.IndexOf(availableLangTopics, idLanguage) >= 0)
                    {
                        continue;
                    }

                    var parms = new List<SqlParameter>() { new SqlParameter("@topicId", idTopic),
                                                       new SqlParameter("@ContactID", ContactID),
                                                       new SqlParameter("@strFormID",_form_id),
                                                       new SqlParameter("@languageId",idLanguage)};
                    queryString = @" 
                                Insert into NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_CUB_Languages_Id) 
                                    values ( @topicId, @ContactID ,0 ,1 , @strFormID,  @languageId );

                                Update NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES Set checked=0, status=0 
                                    Where fk_contact_id = @ContactID
                                            AND fk_categories_topics_id = @topicId
                                            AND fk_CUB_Languages_Id = @languageId ";

                    DB.ExecuteNonQuery(queryString, parms.ToArray());
                }
            }
            #endregion

            if (checkInSelected || checkOutSelected)
                MessageInfo.Visible = true;
           
            else
                MessageInfo.Visible = false;



            //remember newly checked categories in session
            InitCategories();


            //send notfication email
            #region Notification and Sending Message
            this.Contact = new Renmenex.Contact.Contact();
            // Loaded from the ci query value; getInputData and getFieldLabelAndValue read
            // this.Contact, so it must be loaded before notifications are built.
            this.Contact.Load(Request.QueryString["ci"]);
            BuildNotificationPerTopic("nl_notification_A_" + FormLabel);
            #endregion
            #region mark category change if languages or cat-topics changed

            // The after-save snapshots use the same queries as the before-save ones, so
            // CompareDataTable compares like with like.
            var tblLanguageCheckedItemsAfterSave = new DataTable();
            string queryString1 = @"SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            SqlParameter[] _parms1 = new SqlParameter[1];
                _parms1[0] = new SqlParameter("@contact_id", ContactID);
            DataSet ds1 = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, queryString1, _parms1);
            if (ds1.Tables.Count > 0)  tblLanguageCheckedItemsAfterSave = ds1.Tables[0];

            DataTable tblCompareLanguageCheckedItemsAfterSave = new DataTable();

            // Despite its variable name, the target table here receives the topic ids, and it is
            // compared with tblCompareCatTopicsBeforeSave.
            queryString = @"SELECT [fk_categories_topics_id] FROM [NL_CONTACT_CATEGORIES_TOPICS] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            ds1 = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, queryString, _parms1);
            if (ds1.Tables.Count > 0) tblCompareLanguageCheckedItemsAfterSave = ds1.Tables[0];

            

            // ChangeCategory is called when either the checked topics or the checked topic
            // languages differ from their state before the save.
            if (!Renmenex.ContentUpdate.UtilCommon.CompareDataTable(tblCompareCatTopicsBeforeSave, tblCompareLanguageCheckedItemsAfterSave) ||
                !Renmenex.ContentUpdate.UtilCommon.CompareDataTable(tblCompareLanguageCheckedItemsBeforeSave, tblLanguageCheckedItemsAfterSave))
            {
                Renmenex.Contact.Contact objContact = new Renmenex.Contact.Contact();
                objContact.Load(ContactID);
                objContact.ChangeCategory();
            }

            #endregion
        }

        /// <summary>
        /// Returns the ids of topics marked visible for the object whose id equals FormLabel; an
        /// empty list when the query gives nothing.
        /// </summary>
        private List<string> getCurrentFormCatTopics()
        {
            List<string> list = new List<string>();
            SqlParameter[] _parms = new SqlParameter[] { new SqlParameter("formID", FormLabel) };
            DataSet ds = DB.ExecuteDataset("SELECT fk_categories_topics_id FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @formID AND visible = 1", _parms);
            if (ds == null || ds.Tables.Count <= 0 || ds.Tables[0].Rows.Count <= 0) return list;

            

            foreach (DataRow row in ds.Tables[0].Rows)
                list.Add(row["fk_categories_topics_id"].ToString());

            return list;
        }
        //---------------------------------------------------------------------------------
        //nothing changed for this time
        protected void CancelButton_Click(object sender, System.EventArgs e)
        {
            // The redirect issues a fresh GET without the posted values, so the form reloads from
            // stored data and Page_Load treats it as a first load.
            Response.Redirect(Request.Url.AbsoluteUri);
        }

        //---------------------------------------------------------------------------------

        bool IsCategoryTopicExists(string keyname, DataTable categoriesTopicsList)
        {
            // CatTopicID is already comma-wrapped, so the extra commas give ",,3,7,," and
            // IndexOf(",3,") still matches.
            string selectedCatTopics = "," + CatTopicID + ",";
            foreach (DataRow row in categoriesTopicsList.Rows)
            {
                //searched comparison-parameter is df1-ms
                if (keyname == row["keyname"].ToString().Trim() && selectedCatTopics.IndexOf("," + row["categories_topics_id"].ToString() + ",") >= 0)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// As a side effect it sets CurrentSendEmailCatTopicId to the first matching row's id, or
        /// clears it when there is none. Single quotes are doubled so the values fit inside the
        /// Select filter string.
        /// </summary>
        bool IsSelectedCategoryTopic(string catagory, string topic, DataTable selectedCatTopic)
        {
            DataRow[] rows = selectedCatTopic.Select(string.Format("categories='{0}' AND topics='{1}'", catagory.Replace("'", "''"), topic.Replace("'", "''")));
            if (rows.Length > 0)
            {
                CurrentSendEmailCatTopicId = rows[0]["categories_topics_id"].ToString();
                return true;
            }
            else
            {
                CurrentSendEmailCatTopicId = string.Empty;
                return false;
            }
        }
        /// <summary>
        /// Sends mail only when the labelling "active" field is non-empty. Each child of
        /// category_notification describes one mail. It is sent when that child is active, its
        /// "dimension-category" key belongs to a selected topic, and that topic was newly
        /// subscribed in this save.
        /// </summary>
        private void BuildNotificationPerTopic(string LoadLabellingName)
        {
            CULabelling.LoadByName(LoadLabellingName);
            var active = CULabelling.Fields["active"].Value != "" ? true : false;
            var sender = CULabelling.Fields["sender"].Value;
            var senderAlias = CULabelling.Fields["alias"].Value;

            if (active)
            {
                Objects all_eMails = ((Renmenex.ContentUpdate.Obj)CULabelling).GetChildObjects();
                Renmenex.ContentUpdate.Obj category_notification = all_eMails["category_notification"];
                var categoriesTopicsList = Renmenex.PublicForms.UI.Utility.GetCategoriesTopicsList(FormLang);
                foreach (Relation specificMail in category_notification.ChildRelations)
                {
                    specificMail.ChildObj.LanguageCode = FormLang;
                    var dActive = specificMail.ChildObj.Fields["active"].Value != "" ? true : false;
                    var dimensionOwner = specificMail.ChildObj.Fields["dimension"].Value.EditorReplaceUmlaut(true);
                    var categoryTopic = specificMail.ChildObj.Fields["category"].Value.EditorReplaceUmlaut(true);
                    var dReceiver = specificMail.ChildObj.Fields["receiver"].Value;
                    var dSubject = specificMail.ChildObj.Fields["subject"].Value.EditorReplaceUmlaut(true);
                    var dText = specificMail.ChildObj.Fields["text"].Value;
                    // Example: dimension "A " and category " B" give the key "A-B" after trimming.
                    var keyName = string.Format("{0}-{1}",dimensionOwner.Trim(), categoryTopic.Trim());
                    if (dActive && keyName != "" && IsCategoryTopicExists(keyName, categoriesTopicsList))
                    {                        
                        // This call must come before getInputData, because it sets the topic id
                        // that limits the categories text in the mail body to this topic.
                        if (IsSelectedCategoryTopic(dimensionOwner, categoryTopic, SubscribedTable))
                        {
                            SendMessage.Sender = sender;
                            SendMessage.SenderAlias = senderAlias;
                            SendMessage.Recipient = dReceiver;
                            SendMessage.RecipientAlias = "";
                            SendMessage.Subject = dSubject;
                            string _text = dText;
                            // Only the [InputData] placeholder is replaced; the text then goes
                            // through EditorReplaceUmlaut before being set as the body.
                            _text = _text.Replace("[InputData]", getInputData(true, true, true));

                            _text = _text.EditorReplaceUmlaut(true);
                            SendMessage.Body = _text;
                            SendMessage.Send();
                        }
                    }
                }

                // Cleared so later calls to getFieldLabelAndValue list all subscribed topics
                // again.
                CurrentSendEmailCatTopicId = string.Empty;
            }
        }

        //---------------------------------------------------------------------------------
        //get the profile url
        private string getProfileURL(string deliveryId)
        {
            string _server_port = Request.ServerVariables["SERVER_PORT"];
            string _server_port_secure = Request.ServerVariables["SERVER_PORT_SECURE"];
            if (_server_port_secure == null || _server_port_secure == "0")
                _server_port_secure = "http://";
            else
                _server_port_secure = "https://";

            if (_server_port == null || _server_port == "80" || _server_port == "443")
                _server_port = "";
            else
                _server_port = ":" + _server_port;

            string _appl_path = string.Format("{0}{1}{2}{3}",
            _server_port_secure,
            Request.ServerVariables["SERVER_NAME"],
            _server_port,
            Request.ApplicationPath);

            // Points to nlpro.aspx with the contact code, contact id and form id as co, ci and fi;
            // this.Contact must be loaded first.
            string _url = string.Format("{0}{1}?co={2}&ci={3}&fi={4}",
            _appl_path,
            "/nlpro.aspx",
            this.Contact.Code,
            this.Contact.ContactID, FormLabel);

            return _url;
        }

        //---------------------------------------------------------------------------------
        //get personal data
        private string getInputData(bool? includedRegDate, bool? includedCategories, bool? includedContactID)
        {
            // Output order is contact id, contact data, categories and registration date. Each
            // null or false flag omits its part.
            StringBuilder inputData = new StringBuilder();
            DSVisibleFields = Formfield.VisibleFields(Int32.Parse(FormLabel));


            if (includedContactID != null && (bool)includedContactID)
            {
                inputData.AppendLine(getFieldLabelAndValue("ContactID_value"));
                inputData.AppendLine("");
            }

            //Zugeordnete Daten anzeigen
            try
            {
                // Any exception from reading the contact data is swallowed, so the mail is still
                // sent without that block.
                Renmenex.PublicForms.UI.Utility Utility = new Renmenex.PublicForms.UI.Utility();
                inputData.AppendLine(Utility.GetContactData(Contact, Int32.Parse(FormLabel), FormLang.ToString()));
            }
            catch (Exception) { }

            string catTopicFieldString = getFieldLabelAndValue("Categories");
            // Append adds no line break, so the registration date block below first ends this line
            // with AppendLine and then adds a blank line.
            if (catTopicFieldString != "" && includedCategories!= null && (bool) includedCategories ) 
            {
                inputData.AppendLine("");
                inputData.Append(catTopicFieldString);
            }
            if (includedRegDate != null && (bool) includedRegDate)
            {
                if (catTopicFieldString != "")
                    inputData.AppendLine("");
                inputData.AppendLine("");
                inputData.Append(getFieldLabelAndValue("RegDate"));
            }

            return inputData.ToString();
        }

        /// <summary>
        /// Returns "label: value", with the trimmed label padded to 23 characters before the colon.
        /// Example: "Name" gives "Name" plus 19 spaces, then ":" and " Smith". An empty value
        /// returns "" so the line is left out.
        /// </summary>
        private string getFieldLabelAndValue(string fieldName)
        {
            string fieldLabel = DBLabelling.GetString(fieldName);
            // Looked up by reflection first; the switch below replaces the value, and sometimes
            // the label, for the special field names.
            string fieldValue = getContactValue(fieldName);

            switch (fieldName.ToLower())
            {
                case "languageid":
                    fieldValue = Renmenex.PublicForms.UI.Utility.GetLanguageNameById(FormLabel);
                    break;
                case "countrycode":
                    fieldValue = Renmenex.PublicForms.UI.Utility.GetCountryById(fieldValue, FormLabel);
                    break;
                case "categories":
                    // With no current topic, every subscribed topic is listed. Otherwise only the
                    // topic being notified is listed: as a filtered copy of SubscribedTable when
                    // individualTopicLanguage is "1", or by its id string when it is not.
                    if (CurrentSendEmailCatTopicId == string.Empty)
                    {
                        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                        {
                            fieldValue = Renmenex.PublicForms.UI.Utility.GetSubscriptionTopics(Contact.ContactID, FormLang.ToString(), SubscribedTable, false, FormLabel);
                        }
                        else
                            fieldValue = Renmenex.PublicForms.UI.Utility.GetSubscriptionTopics(Contact.ContactID, FormLang.ToString(), CatTopicID, false, FormLabel);
                    }
                    else
                    {
                        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                        {
                            DataTable dt = SubscribedTable.Clone();
                            DataRow[] rows = SubscribedTable.Select(string.Format("categories_topics_id='{0}'", CurrentSendEmailCatTopicId));
                            if (rows.Length > 0)
			    {
                           foreach (DataRow row in rows) dt.ImportRow(row);
			    }
                            fieldValue = Renmenex.PublicForms.UI.Utility.GetSubscriptionTopics(Contact.ContactID, FormLang.ToString(), dt, false, FormLabel);
                        }
                        else
                        {
                            fieldValue = Renmenex.PublicForms.UI.Utility.GetSubscriptionTopics(Contact.ContactID, FormLang.ToString(), CurrentSendEmailCatTopicId, false, FormLabel);
                        }
                    }
                    fieldLabel = DBLabelling.GetString("categorie");
                    break;
                case "regdate":
                    // The registration date is the current server time, formatted like "05.03.2024
                    // 14:07".
                    fieldValue = DateTime.Now.ToString("dd.MM.yyyy HH:mm");
                    fieldLabel = DBLabelling.GetString("DateOfEntry");
                    break;
                case "contactid_value":
                    fieldLabel = DBLabelling.GetString("ContactID");
                    fieldValue = Contact.ContactID;
                    break;
            }

            if (fieldValue == "")
                return "";
            else
                return string.Format("{0} {1}",
                fieldLabel.Trim().PadRight(23, ' ') + ":",
                fieldValue.Trim());
        }

        /// <summary>
        /// A trailing "ID" is removed before the lookup, so "LanguageID" reads the Language
        /// property. Returns "" when Contact has no public property of that exact name.
        /// </summary>
        private string getContactValue(string fieldName)
        {

            if (fieldName.LastIndexOf("ID") == fieldName.Length - 2)
                fieldName = fieldName.Substring(0, fieldName.Length - 2);

            PropertyInfo pInfo = Contact.GetType().GetProperty(fieldName);
            if (pInfo != null)
            {
                return pInfo.GetValue(Contact, null).ToString();
            }
            else return "";

        }
        //---------------------------------------------------------------------------------

        //---------------------------------------------------------------------------------
        //get checked value
        private void GetCheckedValue()
        {

            // Example: "[12_1][12_2]" splits on "]" into "[12_1" and "[12_2"; the "[" is removed
            // below, and the part before "_" is the topic id.
            string[] keys = this.LangFormName.Split("]".ToCharArray(), System.StringSplitOptions.RemoveEmptyEntries);

            // Wraps CatTopicID in commas, so "3,7" becomes ",3,7," and an empty value becomes ",".
            if (!CatTopicID.EndsWith(",")) CatTopicID = CatTopicID + ",";
            if (!CatTopicID.StartsWith(",")) CatTopicID = "," + CatTopicID;


            // Fields are processed in order. When several fields of one topic post a language, the
            // last non-empty one replaces the earlier value in languageCheckedList. A topic that
            // already got a language from an earlier field is not removed by a later empty field.
            foreach (var key in keys)
            {
                string k = key.Replace("[", "");
                var langId = this.Utility.GetFormRequest(k, "");
                var tmp = k.Split(new char[] { '_' });
                if (langId != string.Empty)
                {
                    if (CatTopicID.IndexOf("," + tmp[0] + ",") < 0)
                        CatTopicID = CatTopicID + tmp[0] + ",";

                    if (languageCheckedList.ContainsKey(tmp[0]))
                        languageCheckedList.Remove(tmp[0]);

                    languageCheckedList.Add(tmp[0], langId);
                }
                else
                {
                    // No language posted in any of its fields means the topic is dropped, even if
                    // its own checkbox was posted.
                    if (CatTopicID.IndexOf("," + tmp[0] + ",") >= 0 && !languageCheckedList.ContainsKey(tmp[0]))
                        CatTopicID = CatTopicID.Replace("," + tmp[0] + ",", ",");

                }
            }
        }

        //---------------------------------------------------------------------------------

        //---------------------------------------------------------------------------------
        //add javascript for excep of parent list box
        private void JavascriptFunction()
        {
            // checkParentCat, which uses jQuery, keeps a hidden parent category checkbox in step
            // with its language checkboxes. Checking a language checks the parent. Unchecking one
            // clears the parent once fewer than two checked elements remain inside that class.
            string _s = @"
<script>
function checkParentCat(element, catClass) {
	var parentChkBox = $('.' + catClass).first();

	          // language item is checked
	if( $(element).attr('checked') == true)
	{
		if ( $(parentChkBox).css('display') == 'none')
		{
			$(parentChkBox).attr('checked', 'checked');
		}
	}
	else      // language item is un-checked
	{	
		if ( $(parentChkBox).css('display') == 'none')
		{
			if( $('.'+catClass + ' [checked=checked]').size() < 2 )
            {
				$(parentChkBox).attr('checked', '');
            }
		}
	}
}
</script>";

            ltJsFunctionCheckParent.Text = _s;
        }
        //---------------------------------------------------------------------------------

        private void InitMandatoryValues()
        {
            string catTopicID = Utility.GetFormRequest("CatTopicID", string.Empty);
            var flexibleStr = Renmenex.ContentUpdate.Utility.GetSettingValue("FlexibleMandatoryFormField");
            // The setting counts as on for "1" or a case-insensitive "true"; otherwise the fixed
            // CatSaveMandatoryFormField setting list is used.
            FlexibleField = (flexibleStr.Equals("1") || flexibleStr.Equals("true", StringComparison.OrdinalIgnoreCase));
            if (FlexibleField)
            {
                // Only one leading and one trailing comma are removed; the remaining ids go
                // through BuildTopicIdParameters, which skips entries that are not numbers.
                if (catTopicID.StartsWith(",")) catTopicID = catTopicID.Remove(0, 1);
                if (catTopicID.EndsWith(",")) catTopicID = catTopicID.Remove(catTopicID.LastIndexOf(","), 1);
                
                string queryString = string.Empty;
                var parms = new List<SqlParameter>();
                parms.Add(new SqlParameter("@fk_form_id", FormLabel));

                queryString = @"SELECT [categories_mandatory_formfield_id]
                              ,[fk_categories_topics_id]
                              ,[fk_form_id]
                              ,[formfield_ids]
                      FROM [NL_CATEGORIES_MANDATORY_FORMFIELD]
                      WHERE fk_form_id=@fk_form_id";
                if (catTopicID != string.Empty)
                {
                    queryString = queryString + " AND fk_categories_topics_id IN (" + BuildTopicIdParameters(catTopicID, parms) + ") ";
                }
                else
                {
                    // With no posted topics, the contact's stored checked topics in category 1 are
                    // used instead.
                    queryString = queryString + " AND fk_categories_topics_id IN (" + CurrentTopicIdList() + ") ";
                }

                DataTable tbl = new DataTable();
                DataSet ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, queryString, parms.ToArray());
                if (ds.Tables.Count > 0) tbl = ds.Tables[0];
                // Topic ids that have a mandatory rule for this form; IsBigValidation checks the
                // selection against these.
                CatSaveMandatoryFormField = Array.ConvertAll(tbl.Select(), row => row["fk_categories_topics_id"].ToString());
                MandatoryFormFields = ",";
                // Example: rows with formfield_ids "4, 5" and "9" give ",4,5,9,".
                foreach (DataRow row in tbl.Rows)
                    MandatoryFormFields += row["formfield_ids"].ToString().Replace(" ", "") + ",";

            }
            else
            {
                CatSaveMandatoryFormField = Renmenex.ContentUpdate.Utility.GetSettingValue("CatSaveMandatoryFormField").Split(new char[] { ','
            }, StringSplitOptions.RemoveEmptyEntries);
            }
        }

        // adds one numeric parameter per topic id and returns their names for an IN list
        private static string BuildTopicIdParameters(string idList, List<SqlParameter> parms)
        {
            var names = new List<string>();
            foreach (var id in idList.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int value;
                if (!int.TryParse(id.Trim(), out value)) continue;
                string name = "@topicId" + names.Count;
                parms.Add(new SqlParameter(name, value));
                names.Add(name);
            }
            return names.Count > 0 ? string.Join(",", names) : "NULL";
        }

        /// <summary>
        /// Joins the contact's checked topic ids of category 1, so ids 3 and 7 give "3,7". It
        /// returns "0" when there are none, so the IN list is never empty.
        /// </summary>
        private string CurrentTopicIdList()
        {
            string topicIdlist = string.Empty;
            SqlParameter[] _parms = new SqlParameter[1];
            _parms[0] = new SqlParameter("@fk_contact_id", ContactID);
            string queryString = @"	SELECT [categories_topics_id]
	                        FROM [NL_CONTACT_CATEGORIES_TOPICS]
		                        INNER JOIN [NL_CATEGORIES_TOPICS] ON [NL_CONTACT_CATEGORIES_TOPICS].[fk_categories_topics_id] = [NL_CATEGORIES_TOPICS].[categories_topics_id]
	                        WHERE fk_contact_id=@fk_contact_id AND [NL_CONTACT_CATEGORIES_TOPICS].checked=1
		                        AND [NL_CATEGORIES_TOPICS].fk_categories_id = 1";

            DataTable tbl = new DataTable();
            DataSet ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, queryString, _parms);
            if (ds.Tables.Count > 0) tbl = ds.Tables[0];

            foreach (DataRow row in tbl.Rows)
                topicIdlist = topicIdlist + "," + row["categories_topics_id"].ToString();

            if (topicIdlist.StartsWith(",")) topicIdlist = topicIdlist.Remove(0, 1);
            if (topicIdlist == string.Empty) topicIdlist = "0";
            return topicIdlist;
        }

    }
}
