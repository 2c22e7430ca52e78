/*
 * Lets a contact who arrives from a newsletter link view and change which category topics they
 * subscribe to, and which language each topic uses. Page_Load checks the contact from the ci and
 * co query values and loads labels in the contact's active language. It renders the category list
 * and rewrites the posted CatTopicID through GetCheckedValue, whose topic-to-value map it then
 * hands to PublicCategories. SaveButton_Click uses that rewritten CatTopicID, because ASP.NET runs
 * Page_Load before postback event handlers. A valid nd delivery ID turns on click counting for the
 * first request and change counting when the contact saves.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Collections.Generic;
using Microsoft.ApplicationBlocks.Data;

using Renmenex.SessionState;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    public class NewsletterCategories : System.Web.UI.UserControl
    {
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
        private PublicCategories PublicCategories = new PublicCategories();

        protected Renmenex.Contact.Contact Contact;
        protected Language CULanguage;
        protected Field CULabelling;
        
        public string ContactID;
        protected DataSet DSContact;
        protected DataSet DSProfileObj;
        protected string Language;
        /// <summary>
        /// Posted topic list; after GetCheckedValue it is wrapped in commas, such as ",5,12,", so a
        /// single ID can be matched as ",id,".
        /// </summary>
        protected string CatTopicID;
        /// <summary>
        /// True only when the nd query value passes CheckNewsletterDeliveryID; SaveButton_Click
        /// reads it to decide whether to record a change count.
        /// </summary>
        protected bool toCount;
        protected string NDID;
        protected string LangFormName;
        /// <summary>
        /// Maps a topic ID to the form value of the last non-empty language field seen for that
        /// topic; GetCheckedValue fills it.
        /// </summary>
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();

        protected HtmlGenericControl MessageInfo;
        protected HtmlGenericControl MessageLabel;
        protected Literal CategoriesLiteral;
        protected Button SaveButton;
        protected TextBox ContactIDTextBox;

        protected void Page_Load(object sender, EventArgs e)
        {
            this.Contact = new Renmenex.Contact.Contact();
            CULanguage = new Language();
            CULabelling = new Field();

            // Everything afterwards uses the ID that CheckContactPermission returns for ci and co
            // (defaults "0" and empty), not the raw ci value.
            ContactIDTextBox.Text = this.UtilityCheck.CheckContactPermission(this.Utility.GetQueryString("ci", "0"), this.Utility.GetQueryString("co", ""), Permission.read);
            ContactID = ContactIDTextBox.Text;
            this.Contact.Load(ContactIDTextBox.Text);

            Language = CULanguage.GetActiveLanguage(Contact.LanguageID);

            // The active language code must be numeric, since Convert.ToInt32 throws otherwise.
            CULabelling.LanguageCode = Convert.ToInt32(Language);
            CULabelling.LoadByName("user_categories_B");
            MessageLabel.InnerHtml = CULabelling.Fields["MessageLabel"].Value;
            SaveButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);

            CatTopicID = this.Utility.GetFormRequest("CatTopicID", "");
            // This markup reflects the stored state before any save; SaveButton_Click renders it
            // again after saving.
            CategoriesLiteral.Text = this.PublicCategories.getCategoriesContact("1", Language, this.Contact.ContactID);

            LangFormName = this.Utility.GetFormRequest("LangFormName", "");

            // Must run after CatTopicID and LangFormName are read, because it rewrites CatTopicID
            // from the fields that LangFormName names.
            GetCheckedValue();
            this.PublicCategories.LanguageCheckedList = languageCheckedList;

            MessageInfo.Visible = false;

            //Zählung Klick
            NDID = this.Utility.GetQueryString("nd", "0");
            if (this.UtilityCheck.CheckNewsletterDeliveryID(NDID))
            {
                toCount = true;
                CULabelling.LoadByName("user_info");
                // The click is recorded only on a first request, so a later save postback does not
                // count a second click.
                if (!this.Page.IsPostBack) this.Utility.SaveDeliveryClick(NDID, "-14", this.Contact.ContactID, "104", CULabelling.Fields["UserCategories"].Value, Utility.IsAdminClick(Request));
            }
        }

        /// <summary>
        /// Snapshots the contact's checked topic rows and topic-language rows before and after
        /// saveCategoriesContact. It calls ChangeCategory on a freshly loaded contact only when
        /// UtilCommon.CompareDataTable finds that either pair of snapshots differs.
        /// </summary>
        protected void SaveButton_Click(object sender, EventArgs e) 
        {
            // These stay empty tables when a query returns no result set, so the comparison still
            // gets two tables.
            DataTable oldCatTopics = new DataTable();
            DataTable oldLanguages = new DataTable();
            DataTable newCatTopics = new DataTable();
            DataTable newLanguages = new DataTable();

            string sql = "SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            SqlParameter[] parameters = new SqlParameter[]
            {
                new SqlParameter("@contact_id", ContactID)
            };
            DataSet ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, sql, parameters);
            if (ds.Tables.Count > 0)
                oldLanguages = ds.Tables[0];

            sql = "SELECT [fk_categories_topics_id] FROM [NL_CONTACT_CATEGORIES_TOPICS] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, sql, parameters);
            if (ds.Tables.Count > 0)
                oldCatTopics = ds.Tables[0];

            // Saves the CatTopicID that GetCheckedValue already adjusted during Page_Load.
            this.PublicCategories.saveCategoriesContact("1", CatTopicID, this.Contact.ContactID, NDID);
            CategoriesLiteral.Text = this.PublicCategories.getCategoriesContact("1", Language, this.Contact.ContactID);

            MessageInfo.Visible = true;

            // Counts a change only for a valid delivery ID; this happens before the comparison and
            // so does not depend on whether anything changed.
            if (toCount)
            {
                this.Utility.SaveDeliveryChangeCount(NDID, "-14", this.Contact.ContactID);
            }

            sql = "SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, sql, parameters);
            if (ds.Tables.Count > 0)
                newLanguages = ds.Tables[0];

            sql = "SELECT [fk_categories_topics_id] FROM [NL_CONTACT_CATEGORIES_TOPICS] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, sql, parameters);
            if (ds.Tables.Count > 0)
                newCatTopics = ds.Tables[0];

            if (!UtilCommon.CompareDataTable(oldCatTopics, newCatTopics) || !UtilCommon.CompareDataTable(oldLanguages, newLanguages))
            {
                Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact();
                contact.Load(ContactID);
                contact.ChangeCategory();
            }
        }

        /// <summary>
        /// Reads the language fields listed in LangFormName and keeps CatTopicID in line with them:
        /// a topic with a chosen language is added, a topic with no chosen language is removed.
        /// </summary>
        private void GetCheckedValue() 
        {
            // Example: "[12_de][12_en][15_fr]" splits on "]" into "[12_de", "[12_en", "[15_fr";
            // removing "[" gives field names such as "12_de", whose part before "_" is the topic
            // ID "12".
            string[] Languages = LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            // The two checks wrap the list in commas: "5" becomes ",5,", and an empty value
            // becomes ",".
            if (!CatTopicID.EndsWith(",")) CatTopicID += ",";
            if (!CatTopicID.StartsWith(",")) CatTopicID = "," + CatTopicID;

            foreach (string CatTopicIDLang in Languages)
            {
                string lang = CatTopicIDLang.Replace("[", "");
                string value = this.Utility.GetFormRequest(lang, "");
                string[] arrLang = lang.Split('_');
                if (!value.Equals(""))
                {
                    // The comma-wrapped search stops topic "1" from matching inside ",12,".
                    if (CatTopicID.IndexOf("," + arrLang[0] + ",") < 0)
                        CatTopicID = CatTopicID + arrLang[0] + ",";
                    // Remove-then-Add lets a later language field for the same topic replace the
                    // earlier value instead of throwing on a duplicate key.
                    if (languageCheckedList.ContainsKey(arrLang[0]))
                        languageCheckedList.Remove(arrLang[0]);
                    languageCheckedList.Add(arrLang[0], value);
                }
                else
                {
                    // A topic is removed only if no earlier field for it had a value. For example,
                    // "12_de" = "3" followed by an empty "12_en" keeps 12 in the list.
                    if (CatTopicID.IndexOf("," + arrLang[0] + ",") >= 0 && !languageCheckedList.ContainsKey(arrLang[0]))
                        CatTopicID = CatTopicID.Replace("," + arrLang[0] + ",", ",");
                }
            }
        }
    }
}
