/*
 * Builds checkbox HTML for an object's newsletter categories and topics, and writes a contact's
 * topic choices to the database as stored procedure calls. The render methods set ObjID,
 * LanguageID or ContactID on the shared Categories loader, call Load, and read categories and
 * topics into dsCategories and dsTopics, filtering topics per category with DataView row filters.
 * The save methods split a comma-separated list of topic ids. When the individualTopicLanguage
 * setting is "1" and LanguageCheckedList holds a topic, they write one extended row per language
 * plus a base row; otherwise they write a single base row. The FormID-aware overloads also collect
 * the saved topic ids and pass them, with the contact's topics read before any write, to a
 * subscription notification call. LanguageCheckedList must be filled before a save call for
 * per-language rows to be written.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.SessionState;

namespace Renmenex.PublicForms.UI
{
    public class PublicCategories
    {
        protected CategoriesTopics CUCategories;
        /// <summary>
        /// One loader is shared by all methods, and only the properties a method sets are changed.
        /// For example, a ContactID set by saveCategoriesContact is still set when getCategories
        /// later calls Load, because getCategories assigns only LanguageID and ObjID.
        /// </summary>
        private Categories Categories;
        /// <summary>
        /// Overwritten by every render or save call that loads, so it holds only the result of the
        /// most recent call.
        /// </summary>
        protected DataSet dsCategories;
        protected DataSet dsTopics;
        /// <summary>
        /// Maps a topic id string to a comma-separated list of language ids, for example "12" to
        /// "1,3". A key with a null or empty value yields no languages.
        /// </summary>
        private Dictionary<string, string> mLanguageCheckedList = new Dictionary<string, string>();
        /// <summary>
        /// Assigning null makes the save methods skip the per-language branch, since they test for
        /// null first. LanguagesInTopic does not test, and would throw NullReferenceException on a
        /// null list.
        /// </summary>
        public Dictionary<string, string> LanguageCheckedList
        {
            get
            {
                return this.mLanguageCheckedList;
            }
            set
            {
                this.mLanguageCheckedList = value;
            }
        }
        public PublicCategories()
        {
            this.Categories = new Categories();
        }

        /// <summary>
        /// Turns a value into a SQL string literal by wrapping it in single quotes and doubling
        /// embedded quotes, so O'Brien becomes 'O''Brien'. A null value becomes the bare word NULL.
        /// </summary>
        private static string SqlValue(string value)
        {
            if (value == null)
                return "NULL";
            return "'" + value.Replace("'", "''") + "'";
        }

        /// <summary>
        /// Saves every listed topic as checked (flag 1) for the contact. For example, "12,,15"
        /// splits to "12" and "15" because empty entries are dropped. An empty string writes
        /// nothing, while a null string passes the empty check and then throws on Split.
        /// </summary>
        public void saveCategories(string CatTopicID, string ContactID)
        {
            if (CatTopicID != "")
            {
                string[] CatTopicIDs = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                if (CatTopicIDs != null)
                {
                    for (int i = 0; i < CatTopicIDs.Length; i++)
                    {
                        if (CatTopicIDs[i].ToString() != ",")
                        {
                            // The setting is read last and only for topics present in the language
                            // list, and it is re-read for each topic rather than once per call.
                            if (this.LanguageCheckedList != null && this.LanguageCheckedList.ContainsKey(CatTopicIDs[i]) && ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                            {
                                // With LanguageCheckedList["12"] = "1,3", this gives two extended
                                // calls carrying '1' and '3', followed by one base call.
                                string[] selectedLanguages = this.LanguagesInTopic(CatTopicIDs[i]);

                                foreach(string lang in selectedLanguages)
                                {
                                    Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopic_Extended " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + ",1" + "," + SqlValue(lang));
                                }
                                // The base row is written only when at least one language was
                                // found. A topic whose entry is empty gets no row at all in this
                                // branch.
                                if (selectedLanguages.Length != 0)
                                    Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopic " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + ",1");
                            }
                            else
                            {
                                Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopic " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + ",1");
                            }
                        }

                    }
                }
            }
        }
        /// <summary>
        /// Same flow as the two-argument overload, but the flag comes from Checked, passed as a
        /// quoted string. DOIMode switches every call to the NL_SaveContactReg… procedure family.
        /// </summary>
        public void saveCategories(string CatTopicID, string ContactID, string Checked, bool DOIMode)
        {
            if (CatTopicID != "")
            {
                string[] CatTopicIDs = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                if (CatTopicIDs != null)
                {
                    for (int i = 0; i < CatTopicIDs.Length; i++)
                    {
                        if (CatTopicIDs[i].ToString() != ",")
                        {
                            if (this.LanguageCheckedList != null && this.LanguageCheckedList.ContainsKey(CatTopicIDs[i]) && ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                            {
                                string[] selectedLanguages = this.LanguagesInTopic(CatTopicIDs[i]);
                                foreach (string lang in selectedLanguages)
                                {
                                    if (DOIMode)
                                        Renmenex.Contact.DB.Execute("NL_SaveContactRegCategoryTopic_Extended " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + "," + SqlValue(Checked) + "," + SqlValue(lang));
                                    else
                                        Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopic_Extended " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + "," + SqlValue(Checked) + "," + SqlValue(lang));
                                }
                                if (selectedLanguages.Length != 0)
                                {
                                    if (DOIMode)
                                        Renmenex.Contact.DB.Execute("NL_SaveContactRegCategoryTopic " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + "," + SqlValue(Checked));
                                    else
                                        Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopic " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + "," + SqlValue(Checked));
                                }
                            }
                            else
                            {
                                if (DOIMode)
                                    Renmenex.Contact.DB.Execute("NL_SaveContactRegCategoryTopic " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + "," + SqlValue(Checked));
                                else
                                    Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopic " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + "," + SqlValue(Checked));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Like the DOIMode overload, but it also passes FormID to the …Subscribe procedures and
        /// finishes with one subscription notification for the whole list.
        /// </summary>
        public void saveCategories(string CatTopicID, string ContactID, string Checked, bool DOIMode, string FormID)
        {
            if(CatTopicID != "")
            {
                string[] CatTopicIDs = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                if(CatTopicIDs != null)
                {
                    // Read before any write so the notification receives the contact's topic ids
                    // as they were before this save.
                    List<int> existingTopics = Renmenex.Contact.Utility.GetCategoriesTopicsIdByContact(ContactID);
                    // Collects only ids that received a base row and parse to a positive integer.
                    List<int> topicIds = new List<int>();
                    for (int i = 0; i < CatTopicIDs.Length; i++)
                    {
                        if (CatTopicIDs[i].ToString() != ",")
                        {
                            if (LanguageCheckedList != null && LanguageCheckedList.ContainsKey(CatTopicIDs[i]) && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                            {
                                string[] selectedLanguages = LanguagesInTopic(CatTopicIDs[i]);
                                foreach (string lang in selectedLanguages)
                                {
                                    if (DOIMode)
                                        Renmenex.Contact.DB.Execute("NL_SaveContactRegCategoryTopicSubscribe_Extended " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + "," + SqlValue(Checked) + "," + SqlValue(FormID) + "," + SqlValue(lang));
                                    else
                                        Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopicSubscribe_Extended " + SqlValue(CatTopicIDs[i].ToString()) + "," + SqlValue(ContactID) + "," + SqlValue(Checked) + "," + SqlValue(FormID) + ", 0, " + SqlValue(lang));
                                }
                                if (selectedLanguages.Length != 0)
                                {
                                    int topicId = 0;
                                    // An id such as "abc" or "0" is still sent to the procedure
                                    // but is left out of topicIds.
                                    if (Int32.TryParse(CatTopicIDs[i], out topicId) && topicId > 0)
                                        topicIds.Add(topicId);

                                    // Placeholder {5} puts the procedure name first, and {4} is
                                    // the integer value of the UpdateSubscription notification
                                    // type. For ids "12", contact "7", checked "1", form "3" and
                                    // DOIMode false, this gives
                                    // NL_SaveContactCategoryTopicSubscribe '12', '7', '1', '3',
                                    // followed by that integer.
                                    string storedProc = string.Format("{5} {0}, {1}, {2}, {3}, {4}", SqlValue(CatTopicIDs[i]), SqlValue(ContactID), SqlValue(Checked), SqlValue(FormID), (int)Enums.SubscriptionNotification.NotificationType.UpdateSubscription, DOIMode ? "NL_SaveContactRegCategoryTopicSubscribe" : "NL_SaveContactCategoryTopicSubscribe");
                                    Renmenex.Contact.DB.Execute(storedProc);
                                }
                            }
                            else
                            {
                                int topicId = 0;
                                if (Int32.TryParse(CatTopicIDs[i], out topicId) && topicId > 0)
                                    topicIds.Add(topicId);

                                string storedProc = string.Format("{5} {0}, {1}, {2}, {3}, {4}", SqlValue(CatTopicIDs[i]), SqlValue(ContactID), SqlValue(Checked), SqlValue(FormID), (int) Enums.SubscriptionNotification.NotificationType.UpdateSubscription, DOIMode ? "NL_SaveContactRegCategoryTopicSubscribe" : "NL_SaveContactCategoryTopicSubscribe");
                                Renmenex.Contact.DB.Execute(storedProc);
                            }
                        }
                    }
                    // A FormID or ContactID that does not parse is passed on as 0.
                    int iFormID = 0;
                    int.TryParse(FormID, out iFormID);
                    int iContactID = 0;
                    int.TryParse(ContactID, out iContactID);
                    // The DOI path calls the category-subscription notification without a
                    // language. The other path loads the contact through GetContactLanguage to
                    // pass its language id.
                    if (DOIMode)
                    {
                        Renmenex.Contact.SubscriptionNotification.InsertContactCategorySubscriptionNotification(iFormID, iContactID, topicIds, DOIMode, (int)Enums.SubscriptionNotification.NotificationType.UpdateSubscription, (int)Enums.SubscriptionNotification.NotificationAudit.UpdateSubscription, existingTopics);
                    }
                    else
                    {
                        Renmenex.Contact.SubscriptionNotification.InsertSubscriptionNotification(iFormID, iContactID, topicIds, DOIMode, (int)Enums.SubscriptionNotification.NotificationType.UpdateSubscription, (int)Enums.SubscriptionNotification.NotificationAudit.UpdateSubscription, GetContactLanguage(ContactID), existingTopics);

                    }
                }
            }
        }
        /// <summary>
        /// Renders an ordered list with a header item and one checkbox per visible topic for each
        /// category, loading with language "0". Checked topics that are not visible become hidden
        /// inputs, so they are still posted under the same field name.
        /// </summary>
        public string getCategories(string ObjID, Renmenex.ContentUpdate.Container Container)
        {
            string myHtml = "";
            string Checked = "";

            this.Categories.LanguageID = "0";
            this.Categories.ObjID = ObjID;
            this.Categories.Load();
            this.dsCategories = this.Categories.CategoryList;
            this.dsTopics = this.Categories.TopicList;

            myHtml = myHtml +"<ol class=\"CheckBox\">";

            for (int i = 0; i < this.dsCategories.Tables[0].Rows.Count; i++)
            {

                // The category id is placed unquoted into the row filter below, so it must be a
                // value the filter expression can read as a number.
                string CatID = this.dsCategories.Tables[0].Rows[i]["fk_categories_id"].ToString();
                string Category = this.dsCategories.Tables[0].Rows[i]["category"].ToString();
              
                System.Data.DataView dataView = new System.Data.DataView();
                dataView.Table = this.dsTopics.Tables[0];
                // For category 4 the filter reads "fk_categories_id= 4 And visible = 1".
                dataView.RowFilter = "fk_categories_id= " + CatID + " And visible = 1 ";

                // A category with no visible topics gets no header or checkboxes, but its hidden
                // inputs are still written below.
                if (dataView.Count > 0)
                {
                    myHtml += "<li class=\"Header\">";

                    // The header text comes from the container field named after the category with
                    // its spaces removed plus "Header". For example, "Product News" looks up
                    // "ProductNewsHeader".
                    if ( Container.Fields[Category.Replace(" ", "") + "Header"].Value != "")
                    {
                        myHtml += Container.Fields[Category.Replace(" ", "") + "Header"].Value;

                    }
                    else
                    {
                        // Without a header value, the raw category text is written followed by the
                        // literal suffix "test".
                        myHtml += this.dsCategories.Tables[0].Rows[i]["category"]+"test";
                    }
                    myHtml += "</li>";

                    for (int j = 0; j < dataView.Count; j++)
                    {
                        Checked = "";

                        // Convert.ToBoolean needs a real boolean or a "True"/"False" string in the
                        // checked column.
                        if (Convert.ToBoolean(dataView[j]["checked"]) == true)
                        {
                            Checked = "checked=\"checked\"";
                        }
                        myHtml += "<li>";
                        // Every input shares the name CatTopicID. A posted form therefore carries
                        // all chosen ids under one key, which the save methods take as a
                        // comma-separated list.
                        myHtml += "<input type=\"checkbox\" name=\"CatTopicID\" value=\"" + dataView[j]["categories_topics_id"] + "\" " + Checked + " />";

                        // The topic label is looked up in the container under the exact topic
                        // text. An empty value falls back to the topic text itself.
                        if (Container.Fields[dataView[j]["topic"].ToString()].Value != "")
                        {
                            myHtml += "<label>" + Container.Fields[dataView[j]["topic"].ToString()].Value + "</label>";
                        }
                        else
                        {
                            myHtml += "<label>" + dataView[j]["topic"] + "</label>";
                        }
                        myHtml += "</li>";
                    }
                }

                 // This runs for every category, including those that had no visible topics above.
                 DataView dataView2 = new System.Data.DataView();
                dataView2.Table = this.dsTopics.Tables[0];
                dataView2.RowFilter = "fk_categories_id= " + CatID + " And visible = 0 ";

                for (int j = 0; j < dataView2.Count; j++)
                {
                    if (Convert.ToBoolean(dataView2[j]["checked"]) == true)
                    {
                        myHtml += "<input type=\"hidden\" name=\"CatTopicID\" value=\"" + dataView2[j]["categories_topics_id"] +"\" checked=\"checked\" />";
                    }
                }
            }
          

            myHtml += "</ol>";
            return myHtml;
        }

        /// <summary>
        /// Writes one profile row for every visible topic of the object, not just the posted ones.
        /// The flag is "1" when the topic id appears in CatTopicID and "0" otherwise. A null
        /// CatTopicID writes 0 for every visible topic.
        /// </summary>
        public void saveCategoriesContact(string ObjID, string CatTopicID, string ContactID,string NLDeliveryID)
        {
           
            this.Categories.ObjID = ObjID;
            this.Categories.ContactID = ContactID;
            this.Categories.Load();
            this.dsTopics = this.Categories.TopicList;

            DataView dataView2 = new System.Data.DataView();
            dataView2.Table = this.dsTopics.Tables[0];
            dataView2.RowFilter = " visible = 1 ";

            if (CatTopicID != null)
            {

                // Ids are compared as exact strings, so a posted " 12" does not match a topic id
                // of "12".
                string[] CatTopicIDs = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

                for (int i = 0; i < dataView2.Count; i++)
                {
                    string check = "0";
                    for (int j = 0; j < CatTopicIDs.Length;j++)
                    {
                        if (dataView2[i]["categories_topics_id"].ToString() == CatTopicIDs[j].ToString())
                        {
                            check = "1";
                        }
                    }

                    // In this per-language branch the flag is the literal 1, whatever the computed
                    // check holds.
                    if (LanguageCheckedList != null && LanguageCheckedList.ContainsKey(dataView2[i]["categories_topics_id"].ToString()) && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                    {
                        string[] selectedLanguages = LanguagesInTopic(dataView2[i]["categories_topics_id"].ToString());
                        foreach (string lang in selectedLanguages)
                        {
                            // The topic id goes in unquoted. Convert.ToInt32 turns a null
                            // NLDeliveryID into 0 and throws FormatException on non-numeric text.
                            Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopicProfile_Extended " + dataView2[i]["categories_topics_id"].ToString() + "," + SqlValue(ContactID) + ",1" + "," + Convert.ToInt32(NLDeliveryID) + "," + SqlValue(lang)); 
                        }
                        if(selectedLanguages.Length!=0)
                            Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopicProfile " + dataView2[i]["categories_topics_id"].ToString() + "," + SqlValue(ContactID) + ",1" + "," + Convert.ToInt32(NLDeliveryID));
                    }
                    else
                    {
                        Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopicProfile " + dataView2[i]["categories_topics_id"].ToString() + "," + SqlValue(ContactID) + "," + check + "," + Convert.ToInt32(NLDeliveryID));
                    }
                }
            }
            else
            {
                // In the null branch NLDeliveryID is quoted with SqlValue instead of being
                // converted to an integer.
                for (int i = 0; i < dataView2.Count; i++)
                {
                    if (LanguageCheckedList != null && LanguageCheckedList.ContainsKey(dataView2[i]["categories_topics_id"].ToString()) && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                    {
                        string[] selectedLanguages = LanguagesInTopic(dataView2[i]["categories_topics_id"].ToString());
                        foreach (string lang in selectedLanguages)
                        {
                            Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopicProfile_Extended " + dataView2[i]["categories_topics_id"].ToString() + "," + SqlValue(ContactID) + ",0" + "," + SqlValue(NLDeliveryID) + "," + SqlValue(lang));
                        }
                        if(selectedLanguages.Length!=0)
                            Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopicProfile " + dataView2[i]["categories_topics_id"].ToString() + "," + SqlValue(ContactID) + ",0" + "," + SqlValue(NLDeliveryID));
                    }
                    else
                    {
                        Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopicProfile " + dataView2[i]["categories_topics_id"].ToString() + "," + SqlValue(ContactID) + ",0" + "," + SqlValue(NLDeliveryID));
                    }
                }
            }
        }

      

        /// <summary>
        /// Profile save that adds FormID and formTypeId to the …ProfileSubscribe procedures. It
        /// then sends one notification, always with DOI false and the StandardRegistration type and
        /// StandardSubscription audit values.
        /// </summary>
        public void saveCategoriesContact(string ObjID, string CatTopicID, string ContactID, string NLDeliveryID, string FormID, int formTypeId = 0)
        {
            this.Categories.ObjID = ObjID;
            this.Categories.ContactID = ContactID;
            this.Categories.Load();
            this.dsTopics = this.Categories.TopicList;

            DataView dataView2 = new System.Data.DataView();
            dataView2.Table = this.dsTopics.Tables[0];
            dataView2.RowFilter = " visible = 1 ";

            List<int> topicIds = new List<int>();
            // Captured before the loop writes anything, so the notification compares against the
            // contact's earlier topics.
            List<int> existingTopics = Renmenex.Contact.Utility.GetCategoriesTopicsIdByContact(ContactID);

            if (CatTopicID != null)
            {
                string[] CatTopicIDs = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                string topicId = "";
                for (int i = 0; i < dataView2.Count; i++)
                {
                    string check = "0";
                    for (int j = 0; j < CatTopicIDs.Length; j++)
                    {
                        if (dataView2[i]["categories_topics_id"].ToString() == CatTopicIDs[j].ToString())
                        {
                            check = "1";
                        }
                    }

                    if (LanguageCheckedList != null && LanguageCheckedList.ContainsKey(dataView2[i]["categories_topics_id"].ToString()) && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                    {
                        string[] selectedLanguages = LanguagesInTopic(dataView2[i]["categories_topics_id"].ToString());
                        foreach (string lang in selectedLanguages)
                        {
                            Renmenex.Contact.DB.Execute("NL_SaveContactCategoryTopicProfileSubscribe_Extended " + dataView2[i]["categories_topics_id"].ToString() + "," + SqlValue(ContactID) + ",1" + "," + Convert.ToInt32(NLDeliveryID) + "," + SqlValue(FormID) + "," + SqlValue(lang));
                        }
                        if (selectedLanguages.Length != 0)
                        {
                            // The flag is the literal 1 here, and formTypeId is appended as the
                            // last argument.
                            Renmenex.Contact.DB.Execute(string.Format("NL_SaveContactCategoryTopicProfileSubscribe {0},{1},1,{2},{3},{4}", dataView2[i]["categories_topics_id"], SqlValue(ContactID), Convert.ToInt32(NLDeliveryID), SqlValue(FormID), formTypeId));
                            topicId = dataView2[i]["categories_topics_id"].ToString();
                        }
                    }
                    else
                    {
                        Renmenex.Contact.DB.Execute(string.Format("NL_SaveContactCategoryTopicProfileSubscribe {0},{1},{2},{3},{4},{5}", dataView2[i]["categories_topics_id"], SqlValue(ContactID), check, Convert.ToInt32(NLDeliveryID), SqlValue(FormID), formTypeId));
                        topicId = dataView2[i]["categories_topics_id"].ToString();
                    }

                    // A topic id is added only when the current row was ticked in the post and the
                    // id parses to a positive integer.
                    if (topicId != "" && check == "1")
                    {
                        int tId = 0;
                        if (Int32.TryParse(topicId, out tId) && tId > 0)
                            topicIds.Add(tId);
                    }
                }
            }
            else
            {
                // With nothing posted, every visible topic is written with flag 0.
                string topicId = "";
                for (int i = 0; i < dataView2.Count; i++)
                {
                    if (LanguageCheckedList != null && LanguageCheckedList.ContainsKey(dataView2[i]["categories_topics_id"].ToString()) && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                    {
                        string[] selectedLanguages = LanguagesInTopic(dataView2[i]["categories_topics_id"].ToString());
                        foreach (string lang in selectedLanguages)
                        {
                            Renmenex.Contact.DB.Execute(string.Format("NL_SaveContactCategoryTopicProfileSubscribe_Extended {0},{1},0,{2},{3},{4}", dataView2[i]["categories_topics_id"], SqlValue(ContactID), SqlValue(NLDeliveryID), SqlValue(FormID), SqlValue(lang)));
                        }
                        if (selectedLanguages.Length != 0)
                        {
                            Renmenex.Contact.DB.Execute(string.Format("NL_SaveContactCategoryTopicProfileSubscribe {0},{1},0 ,{2},{3}, {4}", dataView2[i]["categories_topics_id"], SqlValue(ContactID), SqlValue(NLDeliveryID), SqlValue(FormID), formTypeId));
                            topicId = dataView2[i]["categories_topics_id"].ToString();
                        }
                    }
                    else
                    {
                        Renmenex.Contact.DB.Execute(string.Format("NL_SaveContactCategoryTopicProfileSubscribe {0},{1},0,{2},{3}, {4}", dataView2[i]["categories_topics_id"], SqlValue(ContactID), SqlValue(NLDeliveryID), SqlValue(FormID), formTypeId));
                        topicId = dataView2[i]["categories_topics_id"].ToString();
                    }

                    // Unlike the posted branch, there is no check on the flag here, so each
                    // parseable written topic id is added to the notification list.
                    if (topicId != "")
                    {
                        int tId = 0;
                        if (Int32.TryParse(topicId, out tId) && tId > 0)
                            topicIds.Add(tId);
                    }
                }
            }

            int iFormID = 0;
            int.TryParse(FormID, out iFormID);
            int iContactID = 0;
            int.TryParse(ContactID, out iContactID);
            // The contact's language id comes from a separate contact load. An unparsable FormID
            // or ContactID is passed as 0.
            Renmenex.Contact.SubscriptionNotification.InsertSubscriptionNotification(iFormID, iContactID, topicIds, false, (int)Enums.SubscriptionNotification.NotificationType.StandardRegistration, (int)Enums.SubscriptionNotification.NotificationAudit.StandardSubscription, GetContactLanguage(ContactID), existingTopics);

            
        }

       

    
        /// <summary>
        /// Renders the same list for a given language and contact, using the raw category text as
        /// each header. Rows alternate between classes Row0 and Row1 via j % 2, so the third topic
        /// (j = 2) gets Row0. No hidden inputs are written for topics that are not visible.
        /// </summary>
        public string getCategoriesContact(string ObjID, string LanguageID, string ContactID)
        {
            string myHtml = "";
            string Checked = "";
            this.Categories.ObjID = ObjID;
            this.Categories.LanguageID = LanguageID;
            this.Categories.ContactID = ContactID;
            this.Categories.Load();
            this.dsCategories = this.Categories.CategoryList;
            this.dsTopics = this.Categories.TopicList;

            myHtml = myHtml +"<ol class=\"CheckBox\">";

            for (int i = 0; i < this.dsCategories.Tables[0].Rows.Count; i++)
            {

                string CatID = this.dsCategories.Tables[0].Rows[i]["fk_categories_id"].ToString();
              
                System.Data.DataView dataView = new System.Data.DataView();
                dataView.Table = this.dsTopics.Tables[0];
                dataView.RowFilter = "fk_categories_id= " + CatID + " And visible = 1 ";

                if (dataView.Count > 0)
                {
                    myHtml += "<li class=\"Header\"><label>"+this.dsCategories.Tables[0].Rows[i]["category"] +"</label></li>";
                    for (int j = 0; j < dataView.Count; j++)
                    {
                        Checked = "";

                        // The checked value is compared as the lower-cased string "true". A DBNull
                        // or any other value leaves the box unchecked instead of throwing.
                        if (dataView[j]["checked"].ToString().ToLower() == "true")
                        {
                            Checked = "checked=\"checked\"";
                        }
                        myHtml += "<li class=\"Row"+Convert.ToString(j%2)+"\">";
                        myHtml += "<input type=\"checkbox\" name=\"CatTopicID\" value=\"" + dataView[j]["categories_topics_id"] + "\" " + Checked + " />";
                        myHtml += "<label>" + dataView[j]["topic"] + "</label>";
                        myHtml += "</li>";
                    }
                }
            }
            myHtml = myHtml + "</ol>";
            return myHtml;
        }

        /// <summary>
        /// Returns hidden inputs only, with no surrounding list, for every checked topic of the
        /// object. Categories come from the loader with language "0", and topics come from
        /// NL_ListObjTopicsAdmin rather than the loader's topic list.
        /// </summary>
        public string getCategoriesAsHidden(string ObjID)
        {
            string myHtml = "";


            this.Categories.LanguageID = "0";
            this.Categories.ObjID = ObjID;
            this.Categories.Load();
            this.dsCategories = this.Categories.CategoryList;
            this.dsTopics = Renmenex.Contact.DB.GetDataset("NL_ListObjTopicsAdmin 0," + SqlValue(ObjID));

            for (int i = 0; i < this.dsCategories.Tables[0].Rows.Count; i++)
            {

                string CatID = this.dsCategories.Tables[0].Rows[i]["fk_categories_id"].ToString();
             
                System.Data.DataView dataView = new System.Data.DataView();
                dataView.Table = this.dsTopics.Tables[0];
                // No visible filter is applied here, so checked topics are emitted whether or not
                // they are visible. The result is an empty string when none are checked.
                dataView.RowFilter = "fk_categories_id= " + CatID;
                for (int j = 0; j < dataView.Count; j++)
                {
                    if (dataView[j]["checked"].ToString().ToLower() == "true")
                    {
                        myHtml = myHtml + "<input type=\"hidden\" name=\"CatTopicID\" value=\"" + dataView[j]["categories_topics_id"] + "\" checked=\"checked\" />";
                    }
                }
            }
            return myHtml;
        }


        /// <summary>
        /// Splits the topic's entry on commas and drops empty parts, so "1,,3" gives "1" and "3". A
        /// missing key or a null value gives an empty array.
        /// </summary>
        public string[] LanguagesInTopic(string topicID)
        {
            if (LanguageCheckedList.ContainsKey(topicID) && LanguageCheckedList[topicID] != null)
                return LanguageCheckedList[topicID].Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            else
                return new string[0];
        }

        /// <summary>
        /// Loads the contact and parses its LanguageID, returning 0 when it is not an integer.
        /// </summary>
        private int GetContactLanguage(string contactId)
        {
            int languageId = 0;
            Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact();
            contact.Load(contactId);
            Int32.TryParse(contact.LanguageID, out languageId);
            return languageId;
        }
    }
}
