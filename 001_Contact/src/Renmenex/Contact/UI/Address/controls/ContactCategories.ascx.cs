/*
 * Renders a contact's newsletter categories and topics as subscription checkboxes, and saves the
 * changes when the form is posted back. Page_Load reads settings, the login user and the contact.
 * When a non-empty "save" field is posted it runs SaveReturn, then loads Categories and binds the
 * Category repeater. Each category's ItemDataBound filters the shared DataView and binds a topic
 * grid, whose ItemDataBound writes checkbox, status, rights and date HTML into the cells. The
 * language repeater adds per-language checkboxes. Session["CatTopicList"] holds the topic ids
 * rendered as checked, so the next save can compare them with what comes back and write subscribe
 * or unsubscribe rows.
 */
namespace Renmenex.Contact.UI.Address.controls
{
    using Renmenex.ContentUpdate;
    using Renmenex.Contact;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Collections;
    using System.Collections.Generic;
    using System.Text;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Globalization;
    using Renmenex.Labelling;
    using Microsoft.ApplicationBlocks.Data;
    using DB = Renmenex.Contact.DB;
    using Obj = Renmenex.Contact.Obj;

    public class ContactCategories : UserControl
    {
        /// <summary>
        /// Created anew on every Page_Load and given ContactID, ObjID and LanguageID. After Load it
        /// supplies CategoryList and TopicList, and SaveReturn passes it the posted topic and
        /// visibility lists.
        /// </summary>
        private Categories contactCategories;
        protected Repeater Category;
        /// <summary>
        /// Its first table drives the Category repeater, and Category_ItemDataBound reads it by
        /// ItemIndex, so its row order must match the bound items.
        /// </summary>
        protected DataSet dsCategories;
        /// <summary>
        /// Its first table holds every topic of every category and is the table behind the shared
        /// DataView dv.
        /// </summary>
        protected DataSet dsTopics;
        /// <summary>
        /// UI language id. Labelling sets it from Identity and leaves it at 0 if that read throws.
        /// It picks labels, category flags, subscribe status options and rights rows.
        /// </summary>
        protected int MaskLanguage = 0;
        /// <summary>
        /// Controls only the first-render style of VisibleLiteral. The
        /// contactCategoriesShowInheritance setting can override it.
        /// </summary>
        private bool ShowInheritance = true;
        /// <summary>
        /// Ids of topics rendered as checked. It goes into Session["CatTopicList"] while the topic
        /// grid binds, and SaveReturn reads it back as the state before the user's edits.
        /// </summary>
        private List<string> CatTopicListStart = new List<string>();
        /// <summary>
        /// Shared by both grid handlers. Category_ItemDataBound sets its RowFilter for one
        /// category, and TopicGrid_ItemDataBound reapplies that same filter to find each grid
        /// item's row. The grid is bound inside the category handler, so the filter still belongs
        /// to the current category.
        /// </summary>
        private DataView dv = new DataView();
        /// <summary>
        /// Comma-joined values of the posted CatTopicID checkboxes. GetCheckedValue wraps it in
        /// leading and trailing commas and adds or drops topic ids found through the language
        /// checkboxes.
        /// </summary>
        protected string CatTopicID = string.Empty;
        /// <summary>
        /// Passed to int.Parse when not null. The text "0" turns on the And/Or markup and turns off
        /// the test-person reset.
        /// </summary>
        public string ContactID;
        public string ObjID;
        public bool Admin;
        public bool IsPublic;
        public int CatVisible;
        protected Literal VisibleLiteral;
        /// <summary>
        /// Topic id of the row whose language repeater is being bound.
        /// RepeaterListLanguages_ItemDataBound puts it at the front of each language checkbox name.
        /// </summary>
        private string CurrentCatTopic = string.Empty;
        /// <summary>
        /// Bracketed list of language checkbox names, for example "[42_a][43_b]". It is built
        /// during binding and read back from the posted LangFormName field, so GetCheckedValue
        /// knows which names to look up.
        /// </summary>
        protected string LangFormName = string.Empty;
        /// <summary>
        /// Table returned by the most recent GetLanguages call. The language repeater reads it by
        /// ItemIndex, so it only matches the repeater that was bound right after it was set.
        /// </summary>
        private DataTable dtLanguages = null;
        /// <summary>
        /// Maps a topic id to the posted comma list of language ids checked for it. SaveReturn
        /// hands it to contactCategories before the topic list is saved.
        /// </summary>
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();
        /// <summary>
        /// Value of the NewsletterTestPersonSetting setting, cleared on public pages. "1" and "2"
        /// turn on test-person checkboxes, and "2" also adds them per language.
        /// </summary>
        private string TestPerson = string.Empty;
        protected string TestPersonCatTopicID = string.Empty;
        /// <summary>
        /// Maps a topic id to the posted comma list of language ids marked as test recipient.
        /// SaveTestPersonCheckbox writes one row per language.
        /// </summary>
        private Dictionary<string, string> testPersonCheckedList = new Dictionary<string, string>();
        private User LoginUser = new User();
        private User CurrentContact = new User();
        /// <summary>
        /// Set when the login user is not internal but the viewed contact is. It renders the
        /// test-person checkboxes disabled, and SaveTestPersonCheckbox then writes nothing.
        /// </summary>
        private bool DisableTestPersonCheckbox = false;
        private string TestPersonLabel = "Test person";
        protected HtmlGenericControl bequeathlabel;
        /// <summary>
        /// Raw HTML for hidden inputs. Page_Load starts it with the "save" input and, for
        /// non-admins, appends hidden CatTopicID inputs.
        /// </summary>
        protected string HiddenFields;
        /// <summary>
        /// Per-category switches, each 0 or 1, read from the showstatus, showexpiration and
        /// showrights columns of NL_CATEGORIES.
        /// </summary>
        public class DimensionFields
        {
            public int showStatus;
            public int showExpiration;
            public int showRights;
        }

        /// <summary>
        /// Category_ItemDataBound overwrites this for each category, but only on private pages when
        /// a category row is found. Otherwise it keeps the zeros or the previous category's values.
        /// The topic and language handlers read it while that category's grid binds.
        /// </summary>
        public DimensionFields dimensionFields = new DimensionFields();
        /// <summary>
        /// Column names used both to build the NL_CATEGORIES select and to index its result row.
        /// </summary>
        public const string showStatus = "showstatus";
        public const string showExpiration = "showexpiration";
        public const string showRights = "showrights";
        protected HtmlInputHidden hidContactID;
        /// <summary>
        /// Names of stored procedures, which are executed by putting the name at the front of the
        /// command text or passing it to ExecuteNonQuerySP.
        /// </summary>
        public const string udsp_GetSubScribeStatusByLanguageAndStatus = "udsp_GetSubScribeStatusByLanguageAndStatus";
        public const string udsp_NL_CONTACT_CATEGORIES_TOPICS_SaveSubscribeStatus_id = "udsp_NL_CONTACT_CATEGORIES_TOPICS_SaveSubscribeStatus_id";
        public const string udsp_NL_CATEGORIES_TOPICS_SUBSCRIBE_SaveSubscribeStatus_id = "udsp_NL_CATEGORIES_TOPICS_SUBSCRIBE_SaveSubscribeStatus_id";
        public const string udsp_SaveSubscribeStatus_id_Subscribe = "udsp_SaveSubscribeStatus_id_Subscribe";
        public const string udsp_NL_CONTACT_CATEGORIES_TOPICS_SaveValidFromTo = "udsp_NL_CONTACT_CATEGORIES_TOPICS_SaveValidFromTo";
        public const string udsp_NL_CATEGORIES_TOPICS_SUBSCRIBE_SaveValidFromTo = "udsp_NL_CATEGORIES_TOPICS_SUBSCRIBE_SaveValidFromTo";
        public const string udsp_NL_CONTACT_CATEGORIES_TOPICS_RIGHTS_save = "udsp_NL_CONTACT_CATEGORIES_TOPICS_RIGHTS_save";

        /// <summary>
        /// Column names read from the subscribe-status reader in
        /// GetSubScribeStatusByLanguageAndStatus.
        /// </summary>
        public const string field_SubScribeStatus_Id = "SubScribeStatus_Id";
        public const string field_SubScribeStatus = "SubScribeStatus";
        public const string field_Status = "Status";
        public const string field_fk_language_id = "fk_language_id";
        public const string _RIGHTS_CAT = "_RIGHTS_CAT";

        private Renmenex.Labelling.Labelling CULabelling;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Makes sure the session key exists before later code tests its type.
            if (Session["CatTopicList"] == null)
                Session["CatTopicList"] = string.Empty;
            // Brings back the language checkbox names registered during the previous render, so
            // GetCheckedValue can look them up in the form.
            if (Request.Form["LangFormName"] != null)
                LangFormName = Request.Form["LangFormName"];
            TestPerson = Renmenex.ContentUpdate.Utility.GetSettingValue("NewsletterTestPersonSetting");
            // Public pages never show test-person checkboxes, whatever the setting says.
            if (IsPublic) TestPerson = "";

            this.Labelling();

            // On first render the session list is reset to the empty list. Binding then refills it
            // with the topics shown as checked.
            if (!IsPostBack)
            {
                
                Session["CatTopicList"] = CatTopicListStart;
               
                string strShowInheritanceValue = Renmenex.ContentUpdate.Utility.GetSettingValue("contactCategoriesShowInheritance");
                // Only a non-empty setting is parsed. Convert.ToBoolean throws on text other than
                // true or false.
                if (strShowInheritanceValue != null && 0 < strShowInheritanceValue.Length)
                    ShowInheritance = Convert.ToBoolean(strShowInheritanceValue);
                if (!ShowInheritance)                
                    VisibleLiteral.Text = "style='display:none'"; 
                else
                    VisibleLiteral.Text = "style='display:block'"; 
                // Clearing the inline style removes any style set in markup, so the bequeath label
                // shows.
                bequeathlabel.Style.Clear();
            }

            contactCategories = new Categories();
            if (ContactID != null)
            {
                // int.Parse throws on non-numeric ContactID. The hidden field carries the id to
                // client script and the next post.
                CurrentContact.Load(int.Parse(ContactID));
                contactCategories.ContactID = ContactID;
                hidContactID.Value = ContactID;
            }
            if (ObjID != null)
            {
                contactCategories.ObjID = ObjID;
            }
            // LoginUser is loaded every request because the grid handlers and
            // SaveTestPersonCheckbox check its NewsletterTestPersonSetting.
            int LoginUserID = Renmenex.ContentUpdate.Identity.ContactId;
            LoginUser.Load(LoginUserID);
            if (!LoginUser.Internal)
            {
                if (CurrentContact.Internal)
                    DisableTestPersonCheckbox = true;
            }

            // On pages whose URL lacks "Contact" but has obj_id, objects that are not newsletters
            // show the bequeath section even when ShowInheritance hid it. int.Parse throws on a
            // non-numeric obj_id.
            if (Request.Url.AbsoluteUri.IndexOf("Contact") == -1 && Request.QueryString["obj_id"] != null)
            {
                Obj objBequeath = new Obj();
                objBequeath.Load(int.Parse(Request.QueryString["obj_id"]));
                if (!(objBequeath.ClassID == (int)TargetObject.Newsletter))
                {
                    VisibleLiteral.Text = "style='display:block'"; 
                    bequeathlabel.Style.Clear();
                }
            }
            // The hidden "save" input is always emitted, so any post of the page carries save=true
            // and runs SaveReturn.
            HiddenFields = "<input id='SaveHidden' type='hidden' value='true' name='save' > "; 
            // Set here for the save path. The load path below replaces it with the default or
            // query-string language before Load.
            contactCategories.LanguageID = MaskLanguage.ToString();
            // The save runs before Load, so the grid that follows is bound from the data just
            // written.
            if (Request.Form["save"] != null && Request.Form["save"] != "")
            {
                SaveReturn();
                try
                {
                    // A null setting makes Trim throw, and the catch then treats the flag as "0".
                    redirectFlag = Renmenex.ContentUpdate.Utility.GetSettingValue("CatSaveChange").Trim();
                }
                catch
                {
                    redirectFlag = "0";
                }
                
               
            }
            // When a save set CatSaveChange to a value other than "0" or empty, nothing is loaded
            // or bound for this request. Without a save the field keeps its default "0".
            if (redirectFlag == "0" || string.IsNullOrEmpty(redirectFlag))
            {
                string DefaultLanguage = UtilCommon.GetDefaultLanguage().ToString();
                // A non-empty lang query value overrides the default language for the loaded
                // category and topic text.
                if (!string.IsNullOrEmpty(Request.QueryString["lang"]))
                {
                    DefaultLanguage = Request.QueryString["lang"];
                }
                contactCategories.LanguageID = DefaultLanguage;

                contactCategories.Load();
                dsCategories = contactCategories.CategoryList;
                dsTopics = contactCategories.TopicList;
                Category.DataSource = dsCategories;
                // Binding fires Category_ItemDataBound for each category. That in turn binds each
                // topic grid and updates Session["CatTopicList"].
                Category.DataBind();
                // For non-admins on an object page, checked topics with visible not equal to 1 are
                // never shown. They are emitted as hidden CatTopicID inputs, so the next save
                // still counts them as selected.
                if (!Admin && ObjID != null)
                {
                    DataView dvTopicsTrue = new DataView();
                    dvTopicsTrue.Table = dsTopics.Tables[0];
                    dvTopicsTrue.RowFilter = "visible <> 1 AND checked = 1 ";
                    for (int i = 0; i < dvTopicsTrue.Count; i++)
                    {
                        HiddenFields = HiddenFields + "<input type=hidden  value=" + dvTopicsTrue[i]["categories_topics_id"].ToString() + " name=CatTopicID  >";
                    }
                }
            }
        }

        private void Labelling()
        {
            // Reset first so a failing Identity read below leaves language 0.
            MaskLanguage = 0;
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch { }
            // The Labelling instance is kept in CULabelling and used by the grid handlers for
            // unsubscribe, rights and date labels.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            bequeathlabel.InnerText = CULabelling.getString("BequeathCategoriesLabel");
            // The built-in "Test person" text stays unless a non-empty label exists for this
            // language.
            if (!string.IsNullOrEmpty(CULabelling.getString("TestPerson")))
                TestPersonLabel = CULabelling.getString("TestPerson");
        }

        protected override void OnInit(EventArgs e)
        {
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            InitializeComponent();
            // The ItemDataBound handler is attached here, before Page_Load binds the repeater.
            base.OnInit(e);
        }

        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.Category.ItemDataBound += new RepeaterItemEventHandler(Category_ItemDataBound);
        }
        // Count how many visible topics
        public int countCat()
        {
            // Needs contactCategories to have been loaded in Page_Load. It counts rows whose
            // visible column renders as "True". For example, visible True, False, True gives 2,
            // which is also stored in CatVisible.
            dsTopics = contactCategories.TopicList;
            CatVisible = 0;
            for (int i = 0; i < dsTopics.Tables[0].Rows.Count; i++)
            {
                if (dsTopics.Tables[0].Rows[i]["visible"].ToString() == "True")
                {
                    CatVisible++;
                }
            }
            return CatVisible;
        }
        // Save Contact Categories
        private void SaveReturn()
        {
            // Determine the form id from the contact type
            string sql = "Select fk_contacttype_id from NL_CONTACT where contact_id = @contact_id";
            // Contact type maps to the form id written with every subscribe and unsubscribe row:
            // type 1 gives "3", type 2 gives "2", and any other type or a missing contact gives
            // "0".
            DataSet ds = DB.GetDataset(sql, new SqlParameter[] { new SqlParameter("@contact_id", ContactID) });
            string Fk_form_Id = "0";
            if (ds.Tables[0].Rows.Count > 0)
            {
                string CommunicationType = ds.Tables[0].Rows[0]["fk_contacttype_id"].ToString();
                if ("1" == CommunicationType)
                    Fk_form_Id = "3";
                else if ("2" == CommunicationType)
                    Fk_form_Id = "2";
            }

            #region Get Detail Language Existing and New

            // Snapshot of the contact's checked topic-language pairs before the save. It decides
            // which language rows to unsubscribe, and it is compared with the after snapshot
            // further down.
            DataTable beforeTableTopicLanguage = null;
            string selectsql = "SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            SqlParameter[] paramsDetailLanguage = new SqlParameter[1];
            paramsDetailLanguage[0] = new SqlParameter("@contact_id", ContactID);

            DataSet dsDetailLanguage = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, selectsql, paramsDetailLanguage);
            if (dsDetailLanguage.Tables.Count > 0)
                beforeTableTopicLanguage = dsDetailLanguage.Tables[0];
            else
                beforeTableTopicLanguage = new DataTable();

            #endregion


            #region Get Detail Categories Existing and New

            // Snapshot of the contact's checked topics before the save. It is paired with
            // afterTableCatTopic further down to detect a change. It stays empty if the query
            // returns no table.
            DataTable beforeTableCatTopic = new DataTable();
            DataTable afterTableTopicLanguage = new DataTable();
            DataTable afterTableCatTopic = new DataTable();
            string selectsql1 = "SELECT [fk_categories_topics_id] FROM [NL_CONTACT_CATEGORIES_TOPICS] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";

            // The same parameter array is passed to the later queries on the same contact.
            DataSet dsDetailCategoriesTopic = DB.GetDataset(selectsql1, paramsDetailLanguage);
            if (dsDetailCategoriesTopic.Tables.Count > 0)
                beforeTableCatTopic = dsDetailCategoriesTopic.Tables[0];

            #endregion

            // Runs on every save, before either the subscribe branch or the unsubscribe-all
            // branch.
            contactCategories.ClearTopicList();
            // Save Topics

            // if don't checked nothing CatTopicID set to empty string!
            if (Request.Form["CatTopicID"] != null)
                CatTopicID = Request.Form["CatTopicID"];
            else
                CatTopicID = string.Empty;

            // Topic ids whose non-language test-person checkbox was posted, or empty.
            if (Request.Form["TestPersonTopicID"] != null)
                TestPersonCatTopicID = Request.Form["TestPersonTopicID"];
            else
                TestPersonCatTopicID = string.Empty;

            // Must run after both id strings are read, because it pads them with commas and merges
            // in topics known only through language checkboxes. For example, "12" plus a checked
            // box named "42_x" becomes ",12,42,".
            GetCheckedValue();

            contactCategories.LanguageCheckedList = languageCheckedList;

            // After padding, ",," strips to empty, so a form with nothing checked takes the else
            // branch and unsubscribes every topic rendered as checked.
            if (CatTopicID != string.Empty && CatTopicID.Replace(",", "") != string.Empty)
            {
                // RemoveEmptyEntries drops the padding commas: ",12,42," gives ["12","42"].
                string[] lstValue = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                contactCategories.SaveTopicList(lstValue);
                #region TopicLanguage
                // save new or update change
                if (Session["CatTopicList"] is List<string>)
                {
                    // Previous render's checked ids. If the session value is not a list, the
                    // field's own empty list is used, and no unsubscribes happen.
                    CatTopicListStart = (List<string>)Session["CatTopicList"];
                }

                bool isExistID = false;
                
                // Handles topics that were checked before. It unsubscribes languages no longer
                // selected, then writes a topic unsubscribe row when the id is missing from the
                // posted list.
                foreach (string strId in CatTopicListStart)
                {
                    if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                    {
                        //save detail language exists delete
                        if (beforeTableTopicLanguage != null)
                        {
                            // Finds this topic's checked language rows from before the save. strId
                            // is put into the filter text as is.
                            DataRow[] beforeNewRow = beforeTableTopicLanguage.Select("fk_categories_topics_id = " + strId);
                            string[] arrLanguages = contactCategories.LanguagesInTopic(strId);
                            foreach (DataRow dr in beforeNewRow)
                            {
                                // A language checked before but missing from what LanguagesInTopic
                                // returns for this topic gets an unsubscribe row with delivery 0
                                // and status 1.
                                if (Array.IndexOf(arrLanguages, dr["fk_CUB_Languages_Id"].ToString()) < 0)
                                {
                                    string unSubscribeLanNew = "Insert into NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_CUB_Languages_Id) values (@fk_categories_topics_id, @fk_contact_id, 0, 1, @fk_form_id, @fk_CUB_Languages_Id)";
                                    DB.ExecuteNonQuery(unSubscribeLanNew, ContactTopicParams(strId, new SqlParameter("@fk_form_id", Fk_form_Id), new SqlParameter("@fk_CUB_Languages_Id", dr["fk_CUB_Languages_Id"].ToString())));
                                }
                            }
                        }
                    }
                    // Linear search of the posted ids. For example, strId "15" with lstValue
                    // ["12","42"] stays false and leads to an unsubscribe.
                    isExistID = false;
                    foreach (string s in lstValue)
                    {
                        if (strId == s) isExistID = true;
                    }
                    if (!isExistID)
                    {
                        SqlParameter[] param = new SqlParameter[3];
                        param[0] = new SqlParameter("@fk_contact_id", ContactID);
                        param[1] = new SqlParameter("@fk_categories_topics_id", strId);
                        param[2] = new SqlParameter("@fk_form_id", Fk_form_Id);
                        // Copies the contact's current topic row, with its status and validity
                        // dates, into the unsubscribe table using delivery 0, status 1 and form
                        // type 40. If the contact has no such row, nothing is inserted.
                        string sql2 = @"
                                            INSERT INTO NL_CATEGORIES_TOPICS_UNSUBSCRIBE (fk_categories_topics_id,fk_contact_id,fk_delivery_id,STATUS,fk_form_id, fk_form_type_id ,fk_subscribeStatus_id,valid_from,valid_to) 
                                            SELECT fk_categories_topics_id,fk_contact_id,0,1,@fk_form_id, 40, fk_subscribeStatus_id,valid_from,valid_to 
                                            FROM   NL_CONTACT_CATEGORIES_TOPICS
                                            WHERE  fk_categories_topics_id = @fk_categories_topics_id AND fk_contact_id = @fk_contact_id ";
                        DB.ExecuteNonQuery(sql2, param);
                    }

                }
                // Handles the posted ids. New topics get language and topic subscribe rows. Topics
                // already present only get rows for languages newly added.
                foreach (string str in lstValue)
                {
                    isExistID = false;
                    foreach (string s in CatTopicListStart)
                    {
                        if (s == str) isExistID = true;
                    }
                    if (!isExistID)
                    {
                        // In individual-language mode, a newly checked topic also gets one
                        // language subscribe row for each language LanguagesInTopic returns.
                        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                        {
                            string[] arrLanguages = contactCategories.LanguagesInTopic(str);
                            foreach (string detStr in arrLanguages)
                            {
                                //subscribe equal categories_topics_id and CUB_Languages_Id
                                string subTopicLan = "Insert into NL_CATEGORIES_TOPICS_LANGUAGES_SUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_CUB_Languages_Id) values (@fk_categories_topics_id, @fk_contact_id, 0, 1, @fk_form_id, @fk_CUB_Languages_Id)";
                                DB.ExecuteNonQuery(subTopicLan, ContactTopicParams(str, new SqlParameter("@fk_form_id", Fk_form_Id), new SqlParameter("@fk_CUB_Languages_Id", detStr)));
                            }


                        }

                        // Topic-level subscribe row with delivery 0, status 1 and form type 40. It
                        // is written after any language rows.
                        string sql3 = "Insert into NL_CATEGORIES_TOPICS_SUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_form_type_id) values (@fk_categories_topics_id, @fk_contact_id, 0, 1, @fk_form_id, 40)";
                        DB.ExecuteNonQuery(sql3, ContactTopicParams(str, new SqlParameter("@fk_form_id", Fk_form_Id)));
                    }
                    else
                    {
                        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                        {
                            if (beforeTableTopicLanguage != null)
                            {
                                string[] arrLanguages = contactCategories.LanguagesInTopic(str);
                                foreach (string detStr in arrLanguages)
                                {
                                    // Both ids are put into the filter text. No matching
                                    // before-row means this language was newly checked on a topic
                                    // that stays subscribed, so it gets a language subscribe row.
                                    DataRow[] beforeNewRow = beforeTableTopicLanguage.Select(string.Format("fk_categories_topics_id = {0} and fk_CUB_Languages_Id = {1}", str, detStr));
                                    if (beforeNewRow.Length == 0)
                                    {
                                        string subscribeLanNew = "Insert into NL_CATEGORIES_TOPICS_LANGUAGES_SUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_CUB_Languages_Id) values (@fk_categories_topics_id, @fk_contact_id, 0, 1, @fk_form_id, @fk_CUB_Languages_Id)";
                                        DB.ExecuteNonQuery(subscribeLanNew, ContactTopicParams(str, new SqlParameter("@fk_form_id", Fk_form_Id), new SqlParameter("@fk_CUB_Languages_Id", detStr)));
                                    }
                                }
                            }
                        }

                    }
                }
                #endregion
            }
            else
            {
                #region Delete NL_CATEGORIES_TOPICS, NL_CATEGORIES_TOPICS_UNSUBSCRIBE, 
                // Nothing was posted as checked. Every topic rendered as checked is unsubscribed,
                // together with all of its languages that were checked before.
                if (Session["CatTopicList"] != null && Session["CatTopicList"] is List<string>)
                {
                    CatTopicListStart = (List<string>)Session["CatTopicList"];
                }
                foreach (string strId in CatTopicListStart)
                {
                    //unsubscribe on existes rows NL_CATEGORIES_TOPICS_LANGUAGES
                    if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                    {
                        if (beforeTableTopicLanguage != null)
                        {
                            // Unlike the subscribe branch, every earlier checked language of the
                            // topic gets an unsubscribe row here, not just the removed ones.
                            DataRow[] beforeNewRow = beforeTableTopicLanguage.Select("fk_categories_topics_id = " + strId);
                            foreach (DataRow dr in beforeNewRow)
                            {
                                string unSubscribeLanNew = "Insert into NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_CUB_Languages_Id) values (@fk_categories_topics_id, @fk_contact_id, 0, 1, @fk_form_id, @fk_CUB_Languages_Id)";
                                DB.ExecuteNonQuery(unSubscribeLanNew, ContactTopicParams(strId, new SqlParameter("@fk_form_id", Fk_form_Id), new SqlParameter("@fk_CUB_Languages_Id", dr["fk_CUB_Languages_Id"].ToString())));
                            }
                        }
                    }

                    SqlParameter[] paramUnSubscribe = new SqlParameter[3];
                    paramUnSubscribe[0] = new SqlParameter("@fk_contact_id", ContactID);
                    paramUnSubscribe[1] = new SqlParameter("@fk_categories_topics_id", strId);
                    paramUnSubscribe[2] = new SqlParameter("@fk_form_id", Fk_form_Id);
                    // The same insert-select as in the partial branch. It records status and
                    // validity from the contact's current row.
                    string sqlUnSubscribe = @"
                                            INSERT INTO NL_CATEGORIES_TOPICS_UNSUBSCRIBE (fk_categories_topics_id,fk_contact_id,fk_delivery_id,STATUS,fk_form_id, fk_form_type_id,fk_subscribeStatus_id,valid_from,valid_to) 
                                            SELECT fk_categories_topics_id,fk_contact_id,0,1,@fk_form_id, 40, fk_subscribeStatus_id,valid_from,valid_to 
                                            FROM   NL_CONTACT_CATEGORIES_TOPICS
                                            WHERE  fk_categories_topics_id = @fk_categories_topics_id AND fk_contact_id = @fk_contact_id ";
                    DB.ExecuteNonQuery(sqlUnSubscribe, paramUnSubscribe);

                }
                #endregion

            }

            // When the bequeath checkbox is posted and ObjID is not empty, the object's categories
            // are passed to ObjAdmin.BequeathCategories.
            if (Request.Form["bequeathcheckbox"] != null && ObjID != "")
            {
                ObjAdmin.BequeathCategories(int.Parse(ObjID));
            }

            // Save Visible Topics
           
            if (Admin)
            {
                // Only admins post visibility checkboxes. If none are ticked, the field is missing
                // and the visible list is cleared.
                if (Request.Form["CatTopicVisibleID"] != null)
                {
                    string[] lstValue = Request.Form["CatTopicVisibleID"].Split(new char[] { ',' });
                    contactCategories.SaveVisibleTopicList(lstValue);
                }
                else
                {
                    contactCategories.ClearVisibleTopicList();
                }
            }

            // Save Category Conditions
            if (Request.Form["CatID"] != null)
            {
                // One array is reused for every category, and its three slots are replaced before
                // each call.
                SqlParameter[] param = new SqlParameter[3];
                string[] lstCatId = Request.Form["CatID"].Split(new char[] { ',' });
                for (int i = 0; i < lstCatId.Length; i++)
                {
                    // Reads the radio group that Category_ItemDataBound rendered as "Condition"
                    // plus the category id. Categories without a chosen value are skipped.
                    string condition = Request.Form["Condition" + lstCatId[i]];
                    if (!string.IsNullOrEmpty(condition))
                    {
                        param[0] = new SqlParameter("@fk_categories_id", lstCatId[i]);
                        param[1] = new SqlParameter("@fk_obj_id", ObjID);
                        if (condition == "And")
                        {
                            // "And" sends @and = 1.
                            param[2] = new SqlParameter("@and", 1);
                            DB.ExecuteNonQuerySP("NL_SaveObjCategoryCondition", param);
                        }
                        else if (condition == "Or")
                        {
                            // "Or" builds @and with type BigInt and assigns no value.
                            param[2] = new SqlParameter("@and", SqlDbType.BigInt);
                            DB.ExecuteNonQuerySP("NL_SaveObjCategoryCondition", param);
                        }
                    }
                }
            }

            if (Request.Form["CatVisibleID"] != null)
            {

                string[] lstCatTopicVisibleID = Request.Form["CatTopicVisibleID"].Split(new char[] { ',' });
            }

            // Runs after the topic and language rows are written, so its upserts land on the
            // current rows.
            SaveTestPersonCheckbox();

            #region Complex date

            // after detail language
            selectsql = "SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            // After snapshots use the same queries as the before snapshots, so CompareDataTable
            // compares like with like.
            dsDetailLanguage = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, selectsql, paramsDetailLanguage);
            if (dsDetailLanguage.Tables.Count > 0)
                afterTableTopicLanguage = dsDetailLanguage.Tables[0];

            selectsql = "SELECT [fk_categories_topics_id] FROM [NL_CONTACT_CATEGORIES_TOPICS] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            dsDetailCategoriesTopic = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, selectsql, paramsDetailLanguage);
            if (dsDetailCategoriesTopic.Tables.Count > 0)
                afterTableCatTopic = dsDetailCategoriesTopic.Tables[0];

            // compare and update
            if (!UtilCommon.CompareDataTable(beforeTableCatTopic, afterTableCatTopic) ||
                !UtilCommon.CompareDataTable(beforeTableTopicLanguage, afterTableTopicLanguage))
            {
                Contact c = new Contact();
                c.Load(ContactID);
                c.ChangeCategory();
            }
            #endregion

            // Status and date handling is wrapped as a whole. Any exception is logged through
            // DevLog and ignored, and the subscription rows written above stay.
            try
            {
                char[] cm = { ',' };
                char[] cm1 = { '-' };

                #region Get Data From Input Value
                // Each of these fields comes from several same-named inputs, which ASP.NET joins
                // with commas. Index k pairs the k-th value of each array.
                string DateInputFrom = "";
                if (Request.Form["dateInputFrom"] != null)
                {
                    DateInputFrom = Request.Form["dateInputFrom"];
                }

                string DateInputTo = "";
                if (Request.Form["dateInputTo"] != null)
                {
                    DateInputTo = Request.Form["dateInputTo"];
                }

                string hiddenIndTopic = "";
                if (Request.Form["hiddenInputCatTopicId"] != null)
                {
                    hiddenIndTopic = Request.Form["hiddenInputCatTopicId"];
                }

                string hiddenCatId = "";
                if (Request.Form["hiddenInputCatId"] != null)
                {
                    hiddenCatId = Request.Form["hiddenInputCatId"];
                }

                // A missing field leaves a one-element array holding null. For arrInd that entry
                // is skipped in the loop.
                string[] arrInd = new string[1];
                if (!string.IsNullOrEmpty(hiddenIndTopic)) arrInd = hiddenIndTopic.Split(cm);

                string[] arrHidCat = new string[1];
                if (!string.IsNullOrEmpty(hiddenCatId)) arrHidCat = hiddenCatId.Split(cm);

                string[] arrFrom = new string[1];
                if (!string.IsNullOrEmpty(DateInputFrom)) arrFrom = DateInputFrom.Split(cm);

                string[] arrTo = new string[1];
                if (!string.IsNullOrEmpty(DateInputTo)) arrTo = DateInputTo.Split(cm);

                string[] arrDDL = new string[1];
                string DDL_ShowStatus = "";
                if (Request.Form["ddl_ShowStatus"] != null)
                {
                    DDL_ShowStatus = Request.Form["ddl_ShowStatus"];
                }
                if (DDL_ShowStatus != null) arrDDL = DDL_ShowStatus.Split(cm);

                #endregion

                // One pass per posted hiddenInputCatTopicId, which the grid emits once for each
                // checked topic.
                for (int k = 0; k < arrInd.Length; k++)
                {
                    if (string.IsNullOrEmpty(arrInd[k])) continue;

                    // minDate means "no date" throughout. It is turned back into DBNull before
                    // subscribe rows are inserted.
                    DateTime dateFrom = minDate;
                    DateTime dateTo = minDate;

                    // From and to are emitted as a pair in each checked row, so the same k is used
                    // for arrTo.
                    if (arrFrom.Length > k)
                    {
                        dateFrom = ConvertDate(arrFrom[k]);
                        dateTo = ConvertDate(arrTo[k]);
                    }

                    string[] arrDDLStatus = new string[1];
                    string[] arrCurSatus = new string[1];

                    if (arrDDL.Length > k)
                    {
                        // Status option values look like "contact-topic-status". For example,
                        // "15-42-3" splits to ["15","42","3"], and index 2 is the chosen status
                        // id.
                        arrDDLStatus = arrDDL[k].Split(cm1);
                        arrCurSatus = arrDDL[k].Split(cm1);
                    }

                    bool needToSubscribe = false;

                    // Reads the contact's stored status and validity for this topic, to tell
                    // whether anything changed.
                    DataSet dsTopic = DB.GetDataset("Select fk_subscribeStatus_id, valid_from, valid_to From NL_CONTACT_CATEGORIES_TOPICS Where fk_contact_id = @fk_contact_id And fk_categories_topics_id = @fk_categories_topics_id", ContactTopicParams(arrInd[k]));
                    DateTime valid_fromOnDB = minDate;
                    DateTime valid_toOnDB = minDate;
                    string fk_subscribeStatus_idOnDB = "";
                    if (dsTopic != null && dsTopic.Tables.Count > 0 && dsTopic.Tables[0].Rows.Count > 0)
                    {
                        DataRow dr = dsTopic.Tables[0].Rows[0];
                        // Empty database dates become minDate, so an empty stored date and an
                        // empty web date compare equal.
                        valid_fromOnDB = Convert.ToDateTime(string.IsNullOrEmpty(dr["valid_from"].ToString()) ? minDate  : dr["valid_from"]);
                        DateTime valid_fromOnWeb = dateFrom;
                        valid_toOnDB = Convert.ToDateTime(string.IsNullOrEmpty(dr["valid_to"].ToString()) ? minDate : dr["valid_to"]);
                        DateTime valid_toOnWeb = dateTo;
                        // An empty stored status becomes the text "NULL". It is only used if a
                        // subscribe row is written without a status change.
                        fk_subscribeStatus_idOnDB = string.IsNullOrEmpty(dr["fk_subscribeStatus_id"].ToString()) ? "NULL" : dr["fk_subscribeStatus_id"].ToString();
                        // A status that differs from the stored one always triggers a subscribe
                        // record and replaces the status to record. Otherwise a change in
                        // valid_from or valid_to triggers it.
                        if (arrCurSatus.Length > 1 && !arrCurSatus[2].Equals(dr["fk_subscribeStatus_id"].ToString()))
                        {
                            needToSubscribe = true;
                            fk_subscribeStatus_idOnDB = arrCurSatus[2];
                        }
                        else if (DateTime.Compare(valid_fromOnDB, valid_fromOnWeb) != 0)
                            needToSubscribe = true;
                        else if (DateTime.Compare(valid_toOnDB, valid_toOnWeb) != 0)
                            needToSubscribe = true;
                    }


                    // Passes contact, topic and status ids from the option value to the
                    // status-saving procedure, for each row whose status option split into at
                    // least three parts.
                    if (arrDDLStatus.Length >= 3)
                    {
                        DB.ExecuteNonQuery(udsp_NL_CONTACT_CATEGORIES_TOPICS_SaveSubscribeStatus_id + " @p0, @p1, @p2", new SqlParameter[] { new SqlParameter("@p0", arrDDLStatus[0]), new SqlParameter("@p1", arrDDLStatus[1]), new SqlParameter("@p2", arrDDLStatus[2]) });
                    }

                    // Reloads showexpiration for this row's category. The local dimensionFields
                    // hides the field of the same name, so the flag starts at 0 for each row.
                    dsTopic = DB.GetDataset("Select " + showStatus + "," + showExpiration + "," + showRights + " From NL_CATEGORIES Where categories_id = @categories_id And fk_language_id = " + MaskLanguage, new SqlParameter[] { new SqlParameter("@categories_id", arrHidCat[k]) });
                    ContactCategories.DimensionFields dimensionFields = new ContactCategories.DimensionFields();//欄位啟用狀態
                    if (dsTopic != null && dsTopic.Tables.Count > 0 && dsTopic.Tables[0].Rows.Count > 0)
                    {
                        DataTable dtCategoryTopic = dsTopic.Tables[0];
                        // Only the text "true", in any case, gives 1. Empty or any other value
                        // gives 0.
                        dimensionFields.showExpiration = string.IsNullOrEmpty(dtCategoryTopic.Rows[0][showExpiration].ToString()) ? 0 : dtCategoryTopic.Rows[0][showExpiration].ToString().Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0;
                    }

                    // Validity dates are saved only when both date fields were posted and the
                    // category shows expiration. If the fields were not posted at all, the stored
                    // dates are reused for the subscribe record.
                    if (Request.Form["dateInputFrom"] != null && Request.Form["dateInputTo"] != null)
                    {
                        if (dimensionFields.showExpiration != 0)
                        {
                            // 儲存日期欄位值
                            SqlParameter[] param = new SqlParameter[4];
                            param[0] = new SqlParameter("@fk_contact_id", ContactID);
                            param[1] = new SqlParameter("@fk_categories_topics_id", arrInd[k]);
                            param[2] = new SqlParameter("@valid_from", dateFrom);
                            param[3] = new SqlParameter("@valid_to", dateTo);
                            DB.ExecuteNonQuerySP(udsp_NL_CONTACT_CATEGORIES_TOPICS_SaveValidFromTo, param);
                        }
                    }
                    else
                    {
                        dateFrom = valid_fromOnDB;
                        dateTo = valid_toOnDB;
                    }

                    // Writes a subscribe history row with the current time, the form id, the
                    // status and the validity. Dates equal to minDate by day are written as NULL.
                    if (needToSubscribe)
                    {
                        SqlParameter[] param = new SqlParameter[6];
                        param[0] = new SqlParameter("@fk_contact_id", ContactID);
                        param[1] = new SqlParameter("@fk_categories_topics_id", arrInd[k]);
                        param[2] = new SqlParameter("@fk_form_id", Fk_form_Id);
                        param[3] = new SqlParameter("@fk_subscribeStatus_id", fk_subscribeStatus_idOnDB);
                        if (dateFrom.Date.Equals(minDate.Date))
                        {
                            param[4] = new SqlParameter("@valid_from", DBNull.Value);
                        }
                        else
                        {
                            param[4] = new SqlParameter("@valid_from", dateFrom);
                        }
                        if (dateTo.Date.Equals(minDate.Date))
                        {
                            param[5] = new SqlParameter("@valid_to", DBNull.Value);
                        }
                        else
                        {
                            param[5] = new SqlParameter("@valid_to", dateTo);
                        }
                        string sql2 = @"INSERT INTO NL_CATEGORIES_TOPICS_SUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, created, status, fk_form_id, fk_subscribeStatus_id, valid_from, valid_to) 
                                                      VALUES (@fk_categories_topics_id, @fk_contact_id, 0, GETDATE(), 1, @fk_form_id, @fk_subscribeStatus_id, @valid_from, @valid_to)";
                        DB.ExecuteNonQuery(sql2, param);
                    }
                }
            }
            catch (Exception ex)
            {
                Renmenex.ContentUpdate.DevLog.Write("ContactCategories", "ContactCategories.ascx.cs", "SaveReturn method", ex.Message);
            }
        }

        /// <summary>
        /// Builds a new array each call, with contact and topic parameters first and any extras
        /// after. A SqlParameter cannot belong to two commands' collections, so shared instances
        /// would throw.
        /// </summary>
        private SqlParameter[] ContactTopicParams(string catTopicId, params SqlParameter[] additional)
        {
            List<SqlParameter> parameters = new List<SqlParameter>();
            parameters.Add(new SqlParameter("@fk_contact_id", ContactID));
            parameters.Add(new SqlParameter("@fk_categories_topics_id", catTopicId));
            parameters.AddRange(additional);
            return parameters.ToArray();
        }

        /// <summary>
        /// 確認傳入ID在陣列中是否存在
        /// </summary>
        /// <returns>
        /// true: the id is found among the first n entries
        /// </returns>
        private bool IsSameId(string[] lstId, int n, string s)
        {
            // Checks only the first n entries. An n larger than the array throws
            // IndexOutOfRangeException, and a null s throws on Equals.
            for (int i = 0; i < n; i++)
            {
                if (s.Equals(lstId[i]))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// 轉換輸入日期格式
        /// </summary>
        /// <returns>
        /// DateTime server date type
        /// </returns>
        private DateTime ConvertDate(string strDate)
        {
            // Null or empty input means "no date" and returns minDate without logging.
            if (string.IsNullOrEmpty(strDate))
            {
                return minDate;
            }

            // Swiss-style day.month forms with 2- or 4-digit years and ISO dates, each optionally
            // with minutes or seconds. For example, "05.03.2024" matches "dd.MM.yyyy", and
            // "5.3.24" matches "d.M.yy".
            string[] compatibleDateFormat = {
                "dd.MM.yyyy", "dd.MM.yy", "d.MM.yy" ,"dd.M.yy" ,"d.M.yy", "yyyy-MM-dd",
                "dd.MM.yyyy HH:mm",  "dd.MM.yy HH:mm",  "d.MM.yy HH:mm",  "dd.M.yy HH:mm",  "d.M.yy HH:mm",  "yyyy-MM-dd HH:mm",
                "dd.MM.yyyy HH:mm:ss",  "dd.MM.yy HH:mm:ss",  "d.MM.yy HH:mm:ss",  "dd.M.yy HH:mm:ss",  "d.M.yy HH:mm:ss",  "yyyy-MM-dd HH:mm:ss"
            };

            DateTime temporaryDate;
            // Parsing is exact against the list under the de-CH culture. Any other text is logged
            // and becomes minDate, which later counts as no date.
            if (!DateTime.TryParseExact(strDate, compatibleDateFormat, new CultureInfo("de-CH"), DateTimeStyles.None, out temporaryDate))
            {
                temporaryDate = minDate;
                Renmenex.ContentUpdate.DevLog.Write("ContactCategories", "ContactCategories.ascx.cs", "ConvertDate method", string.Format("Cannot convert the '{0}' string to date time.", strDate));
            }

            return temporaryDate;
        }

        /// <summary>
        /// 取得認購狀態選項列表
        /// </summary>
        /// <returns>
        /// List<SubScribeStatus>
        /// </returns>
        public IList<SubScribeStatus> GetSubScribeStatusByLanguageAndStatus()
        {
            try
            {
                // The language id and status 1 are appended to the procedure name as command text.
                SqlDataReader reader = DB.GetReader(udsp_GetSubScribeStatusByLanguageAndStatus + " " + MaskLanguage.ToString() + ", 1");
                IList<SubScribeStatus> filledTypeList = new List<SubScribeStatus>();
                while (reader.Read())
                {
                    // Empty columns become 0 or the empty string. Non-numeric ids make int.Parse
                    // throw, and the catch rethrows that exception.
                    SubScribeStatus temEntity = new SubScribeStatus
                    {
                        _SubScribeStatusId = int.Parse(string.IsNullOrEmpty(reader[field_SubScribeStatus_Id].ToString()) ? "0" : reader[field_SubScribeStatus_Id].ToString()),
                        _SubScribeStatus = string.IsNullOrEmpty(reader[field_SubScribeStatus].ToString()) ? string.Empty : reader[field_SubScribeStatus].ToString(),
                        _Status = int.Parse(string.IsNullOrEmpty(reader[field_Status].ToString()) ? "0" : reader[field_Status].ToString()),
                        _fk_language_id = int.Parse(string.IsNullOrEmpty(reader[field_fk_language_id].ToString()) ? "0" : reader[field_fk_language_id].ToString())
                    };
                    filledTypeList.Add(temEntity);
                }
                reader.Close();
                return filledTypeList;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Holds one subscribe-status option: its id, display text, status and language. The topic
        /// grid uses the id in option values and the text as the label.
        /// </summary>
        public class SubScribeStatus
        {
            //SubScribeStatus_Id, SubScribeStatus, fk_language_id, Status
            public int _SubScribeStatusId;
            public string _SubScribeStatus;
            public int _Status;
            public int _fk_language_id;
        }

        /// <summary>
        /// Plain holder of four public fields describing a contact's right on a category topic.
        /// </summary>
        public class RightsCat
        {
            public string _RightId;
            public string _ContactId;
            public string _Categories_Topics_Id;
            public int _Checked;
        }

        #region Functions
        /// <summary>
        /// Binds one category. It filters the shared topic view to that category, sets column
        /// headers and visibility by Admin, reads the category's display flags, and binds the
        /// nested TopicGrid. Items with no matching topics are hidden.
        /// </summary>
        private void Category_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            // Header, footer and separator items are skipped. Only data items carry a category
            // row.
            if (e.Item.ItemType == ListItemType.Item | e.Item.ItemType == ListItemType.AlternatingItem)
            {
                // ItemIndex maps straight to the row of the categories table that the repeater is
                // bound to.
                string currentCategoryID = dsCategories.Tables[0].Rows[e.Item.ItemIndex]["fk_categories_id"].ToString();
                dv.Table = dsTopics.Tables[0];
                // Stored so the topic handler can emit this category id in each checked row's
                // hiddenInputCatId.
                this._categoryId = currentCategoryID;
                DataGrid TopicGrid = (DataGrid)e.Item.FindControl("TopicGrid");
                // The handler is attached before DataBind below, so every topic row of this grid
                // passes through it.
                TopicGrid.ItemDataBound += new DataGridItemEventHandler(TopicGrid_ItemDataBound);
                HtmlGenericControl HeaderItem = (HtmlGenericControl)e.Item.FindControl("HeaderItem");
                HeaderItem.InnerHtml = dsCategories.Tables[0].Rows[e.Item.ItemIndex]["category"].ToString();

                // With test persons on and allowed for the login user, the header gets the
                // test-person label on its right.
                if ((TestPerson == "1" || TestPerson == "2") && LoginUser.NewsletterTestPersonSetting)
                    HeaderItem.InnerHtml += string.Format("<div style='float:right'>{0}</div>", TestPersonLabel);

                HtmlGenericControl AndOrDiv = (HtmlGenericControl)e.Item.FindControl("AndOrDiv");

                // The category id is put into the query text. The result is limited to the UI
                // language row.
                DataSet ds = DB.GetDataset(string.Format("Select {0},{1},{2} From NL_CATEGORIES Where categories_id = " + currentCategoryID + " And fk_language_id = " + MaskLanguage, showStatus, showExpiration, showRights));
                /// private要關閉控制項啟用狀態 
                if (!IsPublic && ds != null && ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
                {
                    DataTable dtCategoryTopic = ds.Tables[0];
                    dimensionFields.showStatus = string.IsNullOrEmpty(dtCategoryTopic.Rows[0][showStatus].ToString()) ? 0 : dtCategoryTopic.Rows[0][showStatus].ToString().Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0;
                    dimensionFields.showExpiration = string.IsNullOrEmpty(dtCategoryTopic.Rows[0][showExpiration].ToString()) ? 0 : dtCategoryTopic.Rows[0][showExpiration].ToString().Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0;
                    dimensionFields.showRights = string.IsNullOrEmpty(dtCategoryTopic.Rows[0][showRights].ToString()) ? 0 : dtCategoryTopic.Rows[0][showRights].ToString().Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0;
                }

                if (Admin)
                {
                    // Admins see every topic of the category and get the visibility column with
                    // German headers.
                    dv.RowFilter = "fk_categories_id= " + currentCategoryID;
                    TopicGrid.Columns[1].HeaderText = "Anzeigen ";
                    TopicGrid.Columns[2].HeaderText = "Ausgewählt";
                    TopicGrid.Columns[1].Visible = true;
                }
                else
                {
                    // Others see only topics with visible = 1, and the visibility column is
                    // hidden.
                    dv.RowFilter = "fk_categories_id= " + currentCategoryID + " And visible = 1 ";
                    TopicGrid.Columns[1].HeaderText = "";
                    TopicGrid.Columns[2].HeaderText = "";
                    TopicGrid.Columns[1].Visible = false;

                    // Get And/Or condition from NL_OBJ_Categories on selected ID
                    if (ObjID != null && e.Item.ItemIndex > 0 && dv.Count > 0 && ContactID == "0")
                    {
                        string checkedAnd = "";
                        string checkedOr = "checked";
                        SqlParameter[] param = new SqlParameter[2];
                        param[0] = new SqlParameter("@obj_id", ObjID);
                        param[1] = new SqlParameter("@category", currentCategoryID);
                        SqlDataReader reader = DB.GetReader("NL_CheckCategoryCondition", param);
                        while (reader.Read())
                        {
                            if (reader["AndCondition"].ToString() == "1")
                            {
                                checkedAnd = "checked";
                                checkedOr = "";
                            }
                        }
                        reader.Close();
                        HtmlGenericControl divCondition = (HtmlGenericControl)e.Item.FindControl("divCondition");
                        // The hidden CatID and hidden radios named "Condition" plus the id are
                        // what SaveReturn reads to save the condition.
                        AndOrDiv.InnerHtml = "<input type=\"hidden\" name=\"CatID\" value=\"" + currentCategoryID + "\">" + "<input type=\"radio\" style='display:none' name=\"Condition" + currentCategoryID + "\" value=\"Or\" " + checkedOr + " > " + "<input type=\"radio\" style='display:none' name=\"Condition" + currentCategoryID + "\" value=\"And\" " + checkedAnd + " >";
                    }
                }

                // A category whose filter leaves no topics is hidden, not left as an empty grid.
                if (dv.Count > 0)
                {
                    TopicGrid.DataSource = dv;
                    TopicGrid.DataBind();
                    TopicGrid.Visible = true;
                }
                else
                {
                    e.Item.Visible = false;
                }

            }
        }

        /// <summary>
        /// Builds one topic row's cells. Cell 3 holds the topic id, cell 4 holds "True" when the
        /// contact has it checked, and cell 5 holds "True" when it is visible. The handler adds the
        /// CatTopicID checkbox, optional language repeater, test-person box, status select, rights
        /// popup, date inputs and hidden ids, and keeps the session list of checked ids up to date.
        /// </summary>
        private void TopicGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            string checkedT = "";
            string ShowTxtChecked = "";
            DataSet ds = null;
            string subscribeText = "";
            int indexItem = e.Item.ItemIndex;
            if (e.Item.ItemType == ListItemType.Item | e.Item.ItemType == ListItemType.AlternatingItem)
            {
                bool IsShowTopicText = false;
                bool IsIndividualLanguage = false;
                #region Show Topic Text In Testperson
                // Reapplies the current category's filter to the table and takes the row at this
                // item's index. It depends on dv still holding the filter set in
                // Category_ItemDataBound.
                DataRow[] rows = dv.Table.Select(dv.RowFilter);
                DataRow row = rows[indexItem];
                // The id of the text div, unique per topic. The info icon's script calls use it to
                // toggle the div.
                string TopicTextControlName = "TopicText" + row["categories_topics_id"].ToString();

                Literal LitlTopicText = (Literal)e.Item.FindControl("TopicText");
                bool _CategoryEditText = false;
                if (row["CategoryEditText"] != null)
                    Boolean.TryParse(row["CategoryEditText"].ToString(), out _CategoryEditText);
                bool _ShowText = false;
                if (row["ShowText"] != null)
                    Boolean.TryParse(row["ShowText"].ToString(), out _ShowText);

                string _TopicText = string.Empty;
                if (row["TopicText"] != null) _TopicText = row["TopicText"].ToString();

                // Topic text shows only when the CategoryTextEditable setting is true, both row
                // flags parse as true, and the text is non-empty after removing "&nbsp;". For
                // example, "&nbsp; " counts as empty.
                IsShowTopicText = UtilCommon.IsSettingTrue("CategoryTextEditable") & _CategoryEditText & _ShowText
                    && _TopicText.Replace("&nbsp;", "").Trim() != string.Empty;
                if (IsShowTopicText)
                {
                    LitlTopicText.Text = string.Format("<div class=\"TopicTextAdmin\" id=\"{1}\">{0}</div>", _TopicText, TopicTextControlName);
                }

                Literal LitlTopicTitle = (Literal)e.Item.FindControl("TopicTitle");
                LitlTopicTitle.Text = row["Topic"].ToString() + (IsShowTopicText ? string.Format(" <img class='imgInfo' src=\"../img/icon/info.png\" onclick=\"javascript:ClickToShowHide('{0}');\" onmouseover=\"javascript:Show('{0}');\" onmouseout=\"javascript:Hide('{0}');\">", TopicTextControlName) : "").ToString();
                #endregion


                bool _ShowRow = true;
                string HideLanguageControl = "";

                // Individual-language mode needs the setting at "1" and an IndividualLanguage
                // column holding a value. bool.Parse throws on text other than true or false.
                if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1"
                    && UtilCommon.IsExistedColumn(row, "IndividualLanguage")
                    && !string.IsNullOrEmpty(row["IndividualLanguage"].ToString())
                    && bool.Parse(row["IndividualLanguage"].ToString()))
                {
                    IsIndividualLanguage = true;
                    CurrentCatTopic = row["categories_topics_id"].ToString();

                    // The topic checkbox is still emitted but hidden. The language checkboxes
                    // stand in for it, and GetCheckedValue turns them back into topic ids.
                    HideLanguageControl = " style=\"display:none\"";
                    Repeater RepeaterListLanguages = (Repeater)e.Item.FindControl("RepeaterListLanguages");

                    if (RepeaterListLanguages != null)
                    {
                        // The rowstyle column copies this grid row's item or alternating look onto
                        // every language line. Binding then renders one line per language from
                        // dtLanguages.
                        dtLanguages = GetLanguages(int.Parse(row["fk_topics_id"].ToString()));
                        if (dtLanguages.Rows.Count > 0)
                        {
                            DataColumn styleCol = new DataColumn("rowstyle", typeof(string));
                            styleCol.DefaultValue = e.Item.ItemType == ListItemType.Item ? "row" : "altrow";
                            dtLanguages.Columns.Add(styleCol);

                            RepeaterListLanguages.DataSource = dtLanguages;
                            RepeaterListLanguages.DataBind();

                            // If any language is already checked, the topic-level subscribe date
                            // below is skipped. The language lines show their own dates instead.
                            foreach (DataRow drLan in dtLanguages.Rows)
                            {
                                bool checkedLan = false;
                                Boolean.TryParse(drLan["checked"].ToString(), out checkedLan);
                                if (checkedLan)
                                {
                                    _ShowRow = false;
                                    break;
                                }
                            }
                        }
                        else
                            RepeaterListLanguages.Visible = false;

                        // Cell 0 spans the checkbox column, and cell 2 is hidden, because the
                        // language lines replace the topic checkbox.
                        e.Item.Cells[0].Attributes.Add("colspan", "2");
                        e.Item.Cells[2].Visible = false;
                    }
                }

                if (Admin)
                {
                    // Admin rows with visible "True" get a pre-ticked visibility checkbox.
                    if (e.Item.Cells[5].Text == "True")
                    {
                        ShowTxtChecked = "Checked";
                    }
                }

                // A checked topic is added once to the session list that SaveReturn will treat as
                // the previous state.
                if (e.Item.Cells[4].Text == "True")
                {
                    checkedT = "Checked";
                    if (Session["CatTopicList"] != null && Session["CatTopicList"] is List<string>)
                    {
                        CatTopicListStart = (List<string>)Session["CatTopicList"];
                    }
                    if (!CatTopicListStart.Contains(e.Item.Cells[3].Text))
                        CatTopicListStart.Add(e.Item.Cells[3].Text);
                    Session["CatTopicList"] = CatTopicListStart;
                    subscribeText = "";
                    if (_ShowRow)
                    {
                        // Both ids are put into the UDF call text. If the UDF gives no date, the
                        // contact's general subscriber_date is shown instead.
                        string sql = string.Format("SELECT [dbo].[udfn_NL_Get_CATEGORIES_TOPICS_SUBSCRIBE_Created]({0},{1})", e.Item.Cells[3].Text, ContactID);

                        subscribeText = GetDateFromDB(sql);

                        if (subscribeText == string.Empty)
                        {
                            subscribeText = GetDateFromDB("select subscriber_date from NL_CONTACT where contact_id = " + ContactID);
                        }
                    }
                }
                else
                {
                    subscribeText = "";
                    // An unchecked topic is taken out of the session list. The latest unsubscribe
                    // time, if any, is shown with its label, and query errors leave the text
                    // empty.
                    if (CatTopicListStart.Contains(e.Item.Cells[3].Text))
                        CatTopicListStart.Remove(e.Item.Cells[3].Text);
                    Session["CatTopicList"] = CatTopicListStart;
                    try
                    {
                        ds = DB.GetDataset("Select top(1) created from NL_CATEGORIES_TOPICS_UNSUBSCRIBE where fk_categories_topics_id = " + e.Item.Cells[3].Text + " and fk_contact_id = " + ContactID + " order by created desc");
                        if (ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0 && ds.Tables[0].Rows[0]["created"] is DateTime)
                            subscribeText = CULabelling.getString("UnsubsribeLabel") + "<div style='padding-left:18px'>" + DateTime.Parse(ds.Tables[0].Rows[0]["created"].ToString()).ToString("dd.MM.yyyy HH:mm:ss") + "<div>";
                    }
                    catch (Exception)
                    { }
                }

                // Column 1 is the admin visibility checkbox. It is posted as CatTopicVisibleID and
                // read only when Admin is set.
                e.Item.Cells[1].Text = "<input type=\"checkbox\" value=\"" + e.Item.Cells[3].Text + "\" name=\"CatTopicVisibleID\" " + ShowTxtChecked + " >";
                if ((TestPerson == "1" || TestPerson == "2") && LoginUser.NewsletterTestPersonSetting)
                {
                    // Disabled when a non-internal user views an internal contact.
                    // SaveTestPersonCheckbox also skips saving in that case.
                    string disabled = DisableTestPersonCheckbox ? "disabled=\"disabled\"" : string.Empty;
                    string testPersonCheked = row["test_recipient"].ToString().ToLower() == "true" ? "checked=\"checked\"" : "";
                    string testPersonTopicID = e.Item.Cells[3].Text;
                    string strInput = string.Format("<div class=\"testperson\"><input type=\"checkbox\" name=\"TestPersonTopicID\" value=\"{0}\" {1} {2}/></div>", testPersonTopicID, testPersonCheked, disabled);
                    // In language mode the topic-level test box appears only with setting "1".
                    // Setting "2" places per-language boxes in the language repeater instead.
                    if (IsIndividualLanguage)
                    {
                        if (TestPerson == "1")
                            LitlTopicTitle.Text += strInput;
                    }
                    else
                    {
                        e.Item.Cells[2].Text += strInput;
                    }
                }
                // Everything below that the save reads back is emitted only for checked topics, so
                // SaveReturn's parallel arrays contain checked topics only.
                bool _hasCheck = checkedT.Equals("Checked", StringComparison.OrdinalIgnoreCase);
                // Both branches write the same CatTopicID checkbox, followed by the subscribe or
                // unsubscribe text.
                if (_hasCheck && dimensionFields.showExpiration == 0 && dimensionFields.showRights == 0 && dimensionFields.showStatus == 0)
                {

                    e.Item.Cells[2].Text += "<div class='divLeft'><input type=\"checkbox\" value=\"" + e.Item.Cells[3].Text + "\" name=\"CatTopicID\" " + checkedT + HideLanguageControl + "><span>" + subscribeText + "</span></div>";
                }
                else
                {
                    e.Item.Cells[2].Text += "<div class='divLeft'><input type=\"checkbox\" value=\"" + e.Item.Cells[3].Text + "\" name=\"CatTopicID\" " + checkedT + HideLanguageControl + "><span>" + subscribeText + "</span></div>";
                }

                // The ordered list wrapper opens only when the category shows at least one of
                // status, expiration or rights.
                bool checkListVisible = dimensionFields.showStatus == 1 || dimensionFields.showExpiration == 1 || dimensionFields.showRights == 1;
                Literal right = (Literal)e.Item.FindControl("Right");
                // In language mode every extra control goes into the Right literal instead of cell
                // 2. The literal is hidden otherwise.
                right.Visible = IsIndividualLanguage;
                if (_hasCheck && checkListVisible)
                {
                    if (IsIndividualLanguage)
                    {
                        right.Text += "<ol class='StatusRight Correction'>";
                    }
                    else
                    {
                        e.Item.Cells[2].Text += "<ol class='StatusRight'>";
                    }
                }
                string categories_topics_id = row["categories_topics_id"].ToString();



                #region 認購區塊
                // Status options are read from the database for each topic row, whether or not the
                // row uses them.
                IList<SubScribeStatus> subScribeStatus = GetSubScribeStatusByLanguageAndStatus();
                string strRightsDIV = "";
                string strSubScribeDiv = "";
                // These hidden inputs are what SaveReturn iterates as arrInd and arrHidCat. Each
                // checked row emits exactly one of each.
                string hiddenInputCatTopicId = "<input type=\"hidden\" name=\"hiddenInputCatTopicId\" value=\"" + categories_topics_id + "\" >";
                string hiddenInputCatId = "<input type=\"hidden\" name=\"hiddenInputCatId\" value=\"" + _categoryId + "\" >";
                #region Rights
                // Builds a hidden rights popup listing every active right for the UI language.
                // Each checkbox's value is "topicId-rightsId", and a right is pre-ticked when the
                // contact already has it for this topic.
                if (!IsPublic && dimensionFields.showRights == 1 && _hasCheck)
                {
                    strRightsDIV = "<img class='imgRight' src='../img/icon/right.gif' alt='' />";
                    DataSet CON_NAME = DB.GetDataset("select firstname, middlename, surname from NL_CONTACT where contact_id = " + ContactID);
                    DataSet CAT_NAME = DB.GetDataset("select categories from NL_CATEGORIES where categories_id = " + categories_topics_id);
                    strSubScribeDiv += "<div class='divRights' style='display:none;'>";
                    strSubScribeDiv += "<div class='title'>" + CULabelling.getString("SetContactTitleLabel") + "</div>";
                    strSubScribeDiv += "<div class='content'>";
                    strSubScribeDiv += "<div>";
                    strSubScribeDiv += string.Concat(CULabelling.getString("SetContact_Contact"), ": ", this.ContactID, " ");
                    if (CON_NAME != null && CON_NAME.Tables.Count > 0 && CON_NAME.Tables[0].Rows.Count > 0)
                    {
                        strSubScribeDiv += string.Concat(CON_NAME.Tables[0].Rows[0]["firstname"], " ", CON_NAME.Tables[0].Rows[0]["middlename"], " ", CON_NAME.Tables[0].Rows[0]["surname"], "<br />");
                    }
                    strSubScribeDiv += string.Concat(CULabelling.getString("SetContact_Category"),": ");
                    if (CAT_NAME != null && CAT_NAME.Tables.Count > 0 && CAT_NAME.Tables[0].Rows.Count > 0)
                    {
                        strSubScribeDiv += string.Concat(CAT_NAME.Tables[0].Rows[0]["categories"]);
                    }
                    strSubScribeDiv += "</div>";
                    strSubScribeDiv += "<div class='right-list'>";
                    strSubScribeDiv += "<div class='header'>";
                    strSubScribeDiv += string.Concat("<div class='cell-left'>",CULabelling.getString("SetContact_Right"),"</div>");
                    strSubScribeDiv += string.Concat("<div class='cell-right'>", CULabelling.getString("SetContact_Assign"), "</div>");
                    strSubScribeDiv += "</div>";
                    DataSet dsRights = DB.GetDataset("SELECT * FROM NL_RIGHTS WHERE status=1 AND fk_language_id = " + MaskLanguage + " ORDER BY rights_id");
                    if (dsRights != null && dsRights.Tables.Count > 0 && dsRights.Tables[0].Rows.Count > 0)
                    {
                        for (int i = 0; i < dsRights.Tables[0].Rows.Count; i++)
                        {
                            DataRow row1 = dsRights.Tables[0].Rows[i];
                            // Rows alternate between the rows1 and rows2 classes, starting with
                            // rows1 for index 0.
                            string rowStyle = i % 2 == 0 ? "rows1" : "rows2";
                            DataSet dsContactRights = DB.GetDataset("SELECT * FROM NL_CONTACT_CATEGORIES_TOPICS_RIGHTS WHERE fk_rights_id = " + row1["rights_id"] + " AND fk_contact_id = " + ContactID + " AND fk_categories_topics_id = " + categories_topics_id);
                            string checkStr = "";
                            if (dsContactRights != null && dsContactRights.Tables.Count > 0 && dsContactRights.Tables[0].Rows.Count > 0)
                            {
                                checkStr = "checked";
                            }
                            strSubScribeDiv += "<div class='" + rowStyle + "'>";
                            strSubScribeDiv += "<div class='cell-left'>"+ row1["rights"] + "</div>";
                            // A new GUID per checkbox keeps element ids unique across rows and
                            // categories.
                            strSubScribeDiv += "<div class='cell-right'><input id='" + Guid.NewGuid().ToString().ToLower() + "' " + checkStr + " name='checkedRightCatTopic' type='checkbox' value='" + categories_topics_id + "-" + row1["rights_id"] + "' /></div>";
                            strSubScribeDiv += "</div>";
                        }
                    }
                    strSubScribeDiv += "</div>";
                    strSubScribeDiv += "<div class='buttons'>";
                    strSubScribeDiv += "<input type='button' class='btn-save' name='SaveRight' value='"+ CULabelling.getString("SetContact_SaveAndClose") +"' />";
                    strSubScribeDiv += "<input type='button' class='btn-cancel' value='"+ CULabelling.getString("SetContact_Cancel") +"' />";
                    strSubScribeDiv += "</div>";
                    strSubScribeDiv += "</div>";
                    strSubScribeDiv += "</div>";

                    // Shown on its own only when status is hidden. With status shown, the icon and
                    // popup go into the status line instead.
                    if (dimensionFields.showStatus != 1)
                    {
                        if (IsIndividualLanguage)
                        {
                            right.Text += "<li><label>" + strRightsDIV + "</label>" + strSubScribeDiv + "</li>";
                        }
                        else
                        {
                            e.Item.Cells[2].Text += "<li><label>" + strRightsDIV + "</label>" + strSubScribeDiv + "</li>";
                        }
                    }
                }
                #endregion
                if (!IsPublic && dimensionFields.showStatus == 1 && _hasCheck)
                {
                    string strTmpHtmlCode = string.Empty;
                    // The select is named ddl_ShowStatus. Each option value is
                    // "contact-topic-status", which SaveReturn splits on '-'.
                    strTmpHtmlCode += "<li><label>" + strRightsDIV + "&nbsp;</label>" + strSubScribeDiv + "<select name=\"ddl_ShowStatus\" id=\"ddl_ShowStatus_" + categories_topics_id + "\" class=\"TextBox\">";
                    object fk_subscribeStatus_id = DB.GetScalar("Select fk_subscribeStatus_id From NL_CONTACT_CATEGORIES_TOPICS Where fk_contact_id = " + ContactID + " And fk_categories_topics_id = " + categories_topics_id);
                    if (subScribeStatus != null && subScribeStatus.Count > 0)
                    {
                        foreach (SubScribeStatus s in subScribeStatus)
                        {
                            // Preselects the option whose id equals the contact's stored status
                            // for this topic.
                            if (fk_subscribeStatus_id.ToString().Equals(s._SubScribeStatusId.ToString(), StringComparison.OrdinalIgnoreCase))
                            {
                                strTmpHtmlCode += "<option selected value=\"" + ContactID + "-" + categories_topics_id + "-" + s._SubScribeStatusId + "\">" + s._SubScribeStatus + "</option>";
                            }
                            else
                            {
                                strTmpHtmlCode += "<option value=\"" + ContactID + "-" + categories_topics_id + "-" + s._SubScribeStatusId + "\">" + s._SubScribeStatus + "</option>";
                            }
                        }
                    }
                    strTmpHtmlCode += "</select></li>";
                    if (IsIndividualLanguage)
                    {
                        right.Text += strTmpHtmlCode;
                    }
                    else
                    {
                        e.Item.Cells[2].Text += strTmpHtmlCode;
                    }
                }
                // Date inputs are emitted for every checked private row. Without expiration they
                // are hidden inputs carrying the stored dates, so each checked row still posts one
                // from and one to value.
                if (!IsPublic & _hasCheck)
                {
                    DataSet dsValidFrom_To = DB.GetDataset("Select valid_from, valid_to From NL_CONTACT_CATEGORIES_TOPICS Where fk_contact_id = " + ContactID + " And fk_categories_topics_id = " + categories_topics_id);
                    string startDate = string.Empty;
                    string endDate = string.Empty;
                    if (dsValidFrom_To != null && dsValidFrom_To.Tables.Count > 0 && dsValidFrom_To.Tables[0].Rows.Count > 0)
                    {
                        if (!string.IsNullOrEmpty(dsValidFrom_To.Tables[0].Rows[0]["valid_from"].ToString()))
                        {
                            // Stored dates are shown as dd.MM.yyyy, one of the formats ConvertDate
                            // accepts on the way back.
                            startDate = DateTime.Parse(dsValidFrom_To.Tables[0].Rows[0]["valid_from"].ToString()).ToString("dd.MM.yyyy");
                        }
                        if (!string.IsNullOrEmpty(dsValidFrom_To.Tables[0].Rows[0]["valid_to"].ToString()))
                        {
                            endDate = DateTime.Parse(dsValidFrom_To.Tables[0].Rows[0]["valid_to"].ToString()).ToString("dd.MM.yyyy");
                        }
                    }

                    // from
                    string currCalId = "from-" + Guid.NewGuid().ToString().ToLower();
                    string dtControlFrom = "<input type=\"text\" name=\"dateInputFrom\" value=\"" + startDate + "\" id=\"" + currCalId + "\" style='width:70px;' class=\"\">";
                    string dtPickerFrom = GenerateJsDatePicker(currCalId);
                    dtControlFrom = dtControlFrom + dtPickerFrom;
                    if (dimensionFields.showExpiration == 0)
                    {
                        dtControlFrom = "<input type=\"hidden\" name=\"dateInputFrom\" value=\"" + startDate + "\" id=\"" + currCalId + "\" style='width:70px;' class=\"\">";
                    }

                    // to
                    string valId = currCalId.Replace("from", "to");
                    string dtControlTo = "<input type=\"text\" name=\"dateInputTo\" value=\"" + endDate + "\" id=\"" + valId + "\" style='width:70px;' class=\"\">";
                    string dtPickerTo = GenerateJsDatePicker(valId);
                    dtControlTo = dtControlTo + dtPickerTo;
                    if (dimensionFields.showExpiration == 0)
                    {
                        dtControlTo = "<input type=\"hidden\" name=\"dateInputTo\" value=\"" + endDate + "\" id=\"" + valId + "\" style='width:70px;' class=\"\">";
                    }

                    if (IsIndividualLanguage)
                    {
                        if (dimensionFields.showExpiration != 0)
                        {
                            right.Text += "<li><label>" + CULabelling.getString("DateFromLabel") + "</label>" + dtControlFrom + "</li>";
                            right.Text += "<li><label>" + CULabelling.getString("DateToLabel") + "</label>" + dtControlTo + "</li>";
                        }
                        else
                        {
                            right.Text += dtControlFrom;
                            right.Text += dtControlTo;
                        }
                    }
                    else
                    {
                        if (dimensionFields.showExpiration != 0)
                        {
                            e.Item.Cells[2].Text += "<li><label>" + CULabelling.getString("DateFromLabel") + "</label>" + dtControlFrom + "</li>";
                            e.Item.Cells[2].Text += "<li><label>" + CULabelling.getString("DateToLabel") + "</label>" + dtControlTo + "</li>";
                        }
                        else
                        {
                            e.Item.Cells[2].Text += dtControlFrom;
                            e.Item.Cells[2].Text += dtControlTo;
                        }
                    }
                }

                if (_hasCheck)
                {
                    if (IsIndividualLanguage)
                    {
                        // Hidden ids go in the same container as the row's other controls.
                        right.Text += hiddenInputCatTopicId;
                        right.Text += hiddenInputCatId;
                    }
                    else
                    {
                        e.Item.Cells[2].Text += hiddenInputCatTopicId;
                        e.Item.Cells[2].Text += hiddenInputCatId;
                    }
                }
                // Closes the list opened under the same condition above.
                if (_hasCheck && checkListVisible)
                {
                    if (IsIndividualLanguage)
                    {
                        right.Text += "</ol>";
                    }
                    else
                    {
                        e.Item.Cells[2].Text += "</ol>";
                    }
                }
                #endregion
            }
        }

        public string GetMessageValidateDate()
        {
            // Returns the invalid-dates message in the UI language, through a separate Labelling
            // instance.
            Renmenex.Labelling.Labelling tmpCU = new Renmenex.Labelling.Labelling(MaskLanguage);
            return tmpCU.getString("InputDatesNotValidLabel");
        }

        /// <summary>
        /// Returns a script tag that attaches a jQuery UI datepicker to the given input id. Its
        /// "dd.mm.yy" format gives a two-digit day, two-digit month and four-digit year, which
        /// matches ConvertDate's "dd.MM.yyyy". UI language 0 gets German day and month names, any
        /// other language English. The language is read from Identity, not MaskLanguage.
        /// </summary>
        private static string GenerateJsDatePicker(string dateInputId)
        {
            string result = string.Empty;
            result += "<script type=\"text/javascript\">";
            result += "$( function()";
            result += "{";
            result += "$('#" + dateInputId + "').datepicker({";
            result += "inline: true,";
            result += "changeMonth: true,";
            result += "changeYear: true,";
            result += "dateFormat: \"dd.mm.yy\",";
            result += "showOn: 'button',";
            result += "firstDay: 1,";
            result += "buttonImage: '../img/icon/calendar.gif',";
            result += "buttonImageOnly: true,";
            if (Renmenex.ContentUpdate.Identity.UILanguageId == 0)
            {
                result += "dayNamesMin: ['So', 'Mo', 'Di', 'Mi', 'Do', 'Fr', 'Sa'],";
                result += "monthNamesShort: ['Jan', 'Feb', 'M&#228;rz', 'Apr', 'Mai', 'Juni', 'Juli', 'Aug', 'Sept', 'Okt', 'Nov', 'Dez']";
            }
            else
            {
                result += "dayNamesMin: ['Su', 'Mo', 'Tu', 'We', 'Th', 'Fr', 'Sa'],";
                result += "monthNamesShort: ['Jan', 'Feb', 'Mar', 'Apr', 'May', 'Jun', 'Jul', 'Aug', 'Sep', 'Oct', 'Nov', 'Dec']";
            }
            result += "});\t";



            result += "});";
            result += "</script>";

            return result;
        }

        protected void RepeaterListLanguages_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            // Reads dtLanguages by this index, so the table must be the one just bound to this
            // repeater.
            int indexItem = e.Item.ItemIndex;
            Literal topic2 = (Literal)e.Item.FindControl("Topic2");
            Literal topic2CheckBox = (Literal)e.Item.FindControl("Topic2CheckBox");

            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                DataRow drLan = dtLanguages.Rows[indexItem];
                // The name starts with the topic id, then an underscore, then the repeater's
                // UniqueID. GetCheckedValue splits on '_' and keeps the first part. All checked
                // languages of one topic share the name, so their values post as one comma list.
                string checkBoxName = CurrentCatTopic + "_" + e.Item.Parent.UniqueID;
                string tmpID = drLan["_CUB_LANGUAGES_ID"].ToString();
                string langTitle = drLan["fullname"].ToString();
                string strChecked = "";
                bool bChecked;
                Boolean.TryParse(drLan["checked"].ToString(), out bChecked);
                string tmpSubscribeText = "";
                if (bChecked)
                {
                    strChecked = "checked=\"checked\" ";

                    if (drLan["fk_categories_topics_id"] != null && drLan["fk_CUB_Languages_Id"] != null)
                    {

                        // A checked language shows its subscribe date only when the category shows
                        // none of status, expiration or rights.
                        if (dimensionFields.showExpiration == 0 && dimensionFields.showRights == 0 && dimensionFields.showStatus == 0)
                        {
                            tmpSubscribeText = GetDateFromDB(string.Format("SELECT [dbo].[udfn_NL_Get_CATEGORIES_TOPICS_LANGUAGES_SUBSCRIBE_Created]({0},{1},{2})", drLan["fk_categories_topics_id"].ToString(), ContactID, drLan["fk_CUB_Languages_Id"].ToString()));
                        }
                    }
                }
                else
                {
                    if (drLan["fk_categories_topics_id"] != null && drLan["fk_CUB_Languages_Id"] != null)
                    {
                        string curlanId = drLan["fk_CUB_Languages_Id"].ToString();
                        string curTopicId = drLan["fk_categories_topics_id"].ToString();
                        if (!string.IsNullOrEmpty(curlanId) && !string.IsNullOrEmpty(curTopicId))
                        {
                            // For an unchecked language, the most recent unsubscribe time is shown
                            // with the unsubscribe label. GetDateFromDB returns empty when there
                            // is none.
                            string sql = string.Format("SELECT Max(created) as created FROM NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE WHERE fk_contact_id = {0} AND fk_categories_topics_id = {1} AND fk_CUB_Languages_Id = {2}", ContactID, curTopicId, curlanId);
                            tmpSubscribeText = GetDateFromDB(sql);
                            if (tmpSubscribeText != "")
                                tmpSubscribeText = CULabelling.getString("UnsubsribeLabel") + "<div style='padding-left:18px'>" + tmpSubscribeText + "<div>";
                        }
                    }
                }

                topic2.Text = "<div class='divLeft'><label for=\"lang" + tmpID + "\">" + langTitle + "</label></div>";
                topic2CheckBox.Text = "<div class='divLeft'><input type=\"checkbox\" " +
                                                       "id=\"lang_" + e.Item.Parent.Parent.UniqueID.Replace("$", "_") + tmpID + "\" " +
                                                       "value=\"" + tmpID + "\" " +
                                                       "name=\"" + checkBoxName + "\" " +
                                                       strChecked + " /><span>" + tmpSubscribeText + "</span></div>";

                // Registers the name once. The substring check stops duplicates across rebinding.
                if (LangFormName.IndexOf(checkBoxName) < 0) LangFormName += string.Format("[{0}]", checkBoxName);

                // With setting "2", each language also gets a test-person checkbox named after the
                // language checkbox with "_TP" added. GetCheckedValue reads it under that name.
                if (TestPerson == "2" && LoginUser.NewsletterTestPersonSetting)
                {
                    string disabled = DisableTestPersonCheckbox ? "disabled=\"disabled\"" : string.Empty;
                    string checkBoxName2 = checkBoxName + "_TP";
                    string testPersonCheked = drLan["test_recipient"].ToString().ToLower() == "true" ? "checked=\"checked\"" : "";

                    topic2CheckBox.Text += string.Format("<div class=\"testperson\"><input type=\"checkbox\" value=\"{0}\" {1} name=\"{2}\" {3} /></div>",
                        tmpID, testPersonCheked, checkBoxName2, disabled);

                }
            }
        }

        private void GetCheckedValue()
        {
            // Splitting on ']' and then removing '[' turns "[42_a][43_b]" into "42_a" and "43_b".
            string[] arrFormName = LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            // Padding with commas lets the ",id," search match whole ids only. For example,
            // "12,15" becomes ",12,15,", so "1" does not match inside "12".
            if (!CatTopicID.EndsWith(",")) CatTopicID += ",";
            if (!CatTopicID.StartsWith(",")) CatTopicID = "," + CatTopicID;
            if (!TestPersonCatTopicID.EndsWith(",")) TestPersonCatTopicID += ",";
            if (!TestPersonCatTopicID.StartsWith(",")) TestPersonCatTopicID = "," + TestPersonCatTopicID;

            foreach (string strKey in arrFormName)
            {
                string checkBoxName = strKey.Replace("[", "");
                string valueChecked = Request.Form[checkBoxName];
                string[] arrKey = checkBoxName.Split(new char[] { '_' });
                if (!string.IsNullOrEmpty(valueChecked))
                {
                    // A topic with at least one checked language counts as checked. Its language
                    // list is stored, and a later duplicate key replaces the earlier entry.
                    if (CatTopicID.IndexOf("," + arrKey[0] + ",") < 0) CatTopicID = CatTopicID + arrKey[0] + ",";

                    if (languageCheckedList.ContainsKey(arrKey[0]))
                        languageCheckedList.Remove(arrKey[0]);
                    languageCheckedList.Add(arrKey[0], valueChecked);
                }
                else
                {
                    // A topic with no language posted is removed from the checked ids, unless an
                    // earlier name for the same topic already recorded languages.
                    if (CatTopicID.IndexOf("," + arrKey[0] + ",") >= 0 && !languageCheckedList.ContainsKey(arrKey[0])) CatTopicID = CatTopicID.Replace("," + arrKey[0] + ",", ",");
                }


                // Same handling for the per-language test-person boxes. A topic is removed from
                // the test-person list only when the setting is "2".
                string checkBoxName2 = checkBoxName + "_TP";
                string valueChecked2 = Request.Form[checkBoxName2];
                if (!string.IsNullOrEmpty(valueChecked2))
                {
                    if (TestPersonCatTopicID.IndexOf("," + arrKey[0] + ",") < 0) TestPersonCatTopicID = TestPersonCatTopicID + arrKey[0] + ",";

                    if (testPersonCheckedList.ContainsKey(arrKey[0]))
                        testPersonCheckedList.Remove(arrKey[0]);
                    testPersonCheckedList.Add(arrKey[0], valueChecked2);
                }
                else
                {
                    if (TestPerson == "2")
                    {
                        if (TestPersonCatTopicID.IndexOf("," + arrKey[0] + ",") >= 0)
                            TestPersonCatTopicID = TestPersonCatTopicID.Replace("," + arrKey[0] + ",", ",");
                    }
                }
            }
        }

        private DataTable GetLanguages(int topicId)
        {
            // With individual languages off, an empty table comes back, so the language repeater
            // is hidden.
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
            {
                SqlParameter[] param;
                StringBuilder strbSQL = new StringBuilder();
                // Without a contact, all active languages of the topic are listed with checked and
                // test_recipient at 0.
                if (string.IsNullOrEmpty(ContactID))
                {
                    param = new SqlParameter[2];
                    param[0] = new SqlParameter("@language_id", MaskLanguage);
                    param[1] = new SqlParameter("@nl_topics_id", topicId);

                    strbSQL.AppendLine("SELECT [_CUB_LANGUAGES_ID]");
                    strbSQL.AppendLine("      , name AS fullname, 0 as checked");
                    strbSQL.AppendLine("      , 0 as test_recipient");
                    strbSQL.AppendLine(" FROM ([dbo].[_CUB_TOPICS_LANGUAGES] t");
                    strbSQL.AppendLine("    INNER JOIN dbo.udvw_CategoryLanguages v ON t.fk_CUB_LANGUAGES_ID = v._CUB_LANGUAGES_ID)");                    
                    strbSQL.AppendLine(" WHERE fk_language_id = @language_id AND fk_NL_topics_id = @nl_topics_id AND t.status=1");
                }
                else
                {
                    // With a contact, each language is left-joined to that contact's language row
                    // for the matching category topic. A missing row shows as unchecked.
                    param = new SqlParameter[3];
                    param[0] = new SqlParameter("@language_id", MaskLanguage);
                    param[1] = new SqlParameter("@nl_topics_id", topicId);
                    param[2] = new SqlParameter("@contact_id", ContactID);

                    strbSQL.AppendLine("SELECT [_CUB_LANGUAGES_ID]");
                    strbSQL.AppendLine("      , name AS fullname, isnull(l.checked,0) as checked, t.fk_CUB_LANGUAGES_ID as fk_CUB_LANGUAGES_ID, l.fk_categories_topics_id as fk_categories_topics_id");
                    strbSQL.AppendLine("      , isnull(test_recipient, 0) as test_recipient");
                    strbSQL.AppendLine(" FROM ([dbo].[_CUB_TOPICS_LANGUAGES] t");
                    strbSQL.AppendLine("    INNER JOIN dbo.udvw_CategoryLanguages v ON t.fk_CUB_LANGUAGES_ID = v._CUB_LANGUAGES_ID) ");
                    strbSQL.AppendLine("    LEFT JOIN NL_CATEGORIES_TOPICS ct ON ct.fk_topics_id = t.fk_NL_topics_id");
                    strbSQL.AppendLine("    LEFT JOIN [dbo].[NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] l ON t.fk_CUB_LANGUAGES_ID = l.fk_CUB_Languages_Id");
                    strbSQL.AppendLine("      AND ct.categories_topics_id = l.fk_categories_topics_id");
                    strbSQL.AppendLine("      AND l.fk_contact_id = @contact_id");
                    strbSQL.AppendLine(" WHERE fk_language_id = @language_id AND fk_NL_topics_id = @nl_topics_id AND t.status=1");
                }

                DataSet ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, strbSQL.ToString(), param);
                if (ds.Tables.Count > 0)
                    dtLanguages = ds.Tables[0];
                else
                    dtLanguages = new DataTable();
            }
            else
                dtLanguages = new DataTable();

            return dtLanguages;
        }

        private void SaveTestPersonCheckbox()
        {
            // Saves nothing when the box was disabled, test persons are off, or the login user
            // lacks the setting.
            if (DisableTestPersonCheckbox) return;
            if (TestPerson != "1" && TestPerson != "2") return;
            if (!LoginUser.NewsletterTestPersonSetting) return;
            try
            {
                // For a real contact, every language row's test flag is cleared first. The
                // procedure is then called with topic and flag parameters that carry no value,
                // before the posted flags are set again.
                if (ContactID != "0")
                {
                    DB.Execute(string.Format("UPDATE NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES SET [test_recipient]=0 WHERE fk_contact_id = {0}", ContactID));
                    DB.Execute("udsp_NL_CONTACT_CATEGORIES_TOPICS_Set_Test_Recipient ", new SqlParameter[] {
                        new SqlParameter("@fk_contact_id", ContactID),
                        new SqlParameter("@fk_categories_topics_id", SqlDbType.BigInt),
                        new SqlParameter("@test_recipient", SqlDbType.BigInt) });
                }

                foreach (KeyValuePair<string, string> kvp in testPersonCheckedList)
                {
                    if (kvp.Value != null)
                    {
                        string[] langID = kvp.Value.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                        string sql = string.Empty;
                        foreach (string s in langID)
                        {
                            // Upserts the language row with test_recipient = 1. A new row is
                            // inserted with checked = 0, so the language is not subscribed.
                            sql = "IF EXISTS (SELECT fk_categories_topics_id FROM NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES where [fk_contact_id]=@fk_contact_id AND [fk_categories_topics_id] = @fk_categories_topics_id AND [fk_CUB_Languages_Id] = @fk_CUB_Languages_Id )";
                            sql += " UPDATE NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES SET [test_recipient]=1 WHERE fk_contact_id = @fk_contact_id AND [fk_categories_topics_id] = @fk_categories_topics_id AND [fk_CUB_Languages_Id] = @fk_CUB_Languages_Id";
                            sql += " ELSE INSERT INTO NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES(fk_contact_id, fk_categories_topics_id, fk_CUB_Languages_Id, checked, test_recipient)";
                            sql += "VALUES (@fk_contact_id,@fk_categories_topics_id,@fk_CUB_Languages_Id,0,1)";

                            DB.ExecuteNonQuery(sql, ContactTopicParams(kvp.Key, new SqlParameter("@fk_CUB_Languages_Id", s)));
                        }
                    }
                }
                // Strips the padding added by GetCheckedValue. For example, ",12,15," becomes
                // "12,15", and an empty result skips the loop.
                string strCatTopicID = TestPersonCatTopicID;
                if (strCatTopicID.StartsWith(",")) strCatTopicID = strCatTopicID.Remove(0, 1);
                if (strCatTopicID.EndsWith(",")) strCatTopicID = strCatTopicID.Remove(strCatTopicID.LastIndexOf(","), 1);
                if (strCatTopicID != string.Empty)
                {
                    string[] arrayKeyStr = strCatTopicID.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                    foreach (string strTopicId in arrayKeyStr)
                    {
                        // Marks each posted topic as a test recipient through the procedure, with
                        // value 1.
                        DB.Execute("udsp_NL_CONTACT_CATEGORIES_TOPICS_Set_Test_Recipient ", new SqlParameter[] {
                            new SqlParameter("@fk_contact_id", ContactID),
                            new SqlParameter("@fk_categories_topics_id", strTopicId),
                            new SqlParameter("@test_recipient", 1) });
                    }
                }

            }
            catch { }
        }
        string GetDateFromDB(string sql)
        {
            string str = "";
            // The query text is run as given. A DBNull result gives the empty string.
            object db = DB.ExecuteScalar(sql);
            if (!Convert.IsDBNull(db))
            {
                try
                {
                    // Dates are shown as dd.MM.yyyy HH:mm:ss. A value that will not convert is
                    // logged with the query text and gives the empty string.
                    str = Convert.ToDateTime(db).ToString("dd.MM.yyyy HH:mm:ss");
                }
                catch (Exception ex)
                {
                    Renmenex.ContentUpdate.DevLog.Write("ContactCategories", "ContactCategories.ascx.cs", "GetDateFromDB", string.Format("Execute '{0}' error '{1}'", sql, ex.Message));
                }
            }
            return str;
        }

        /// <summary>
        /// Id of the category being bound. The topic handler writes it into each checked row's
        /// hiddenInputCatId.
        /// </summary>
        public string _categoryId = string.Empty;
        /// <summary>
        /// "0" or empty lets Page_Load reload and bind after a save. SaveReturn's caller sets it
        /// from CatSaveChange.
        /// </summary>
        public string redirectFlag = "0";
        /// <summary>
        /// Sentinel meaning "no date". It is compared by its Date part, and subscribe rows write it
        /// as NULL.
        /// </summary>
        public DateTime minDate = new DateTime(1900, 1, 1);
        #endregion
    }
}
