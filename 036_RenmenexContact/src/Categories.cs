/*
 * Reads and writes the category and topic assignments of a contact or an object (ObjID) through
 * SQL Server stored procedures and direct updates. A caller sets ObjID, ContactID and LanguageID,
 * and optionally LanguageCheckedList. It then calls Load to fill six DataSets exposed by read-only
 * properties, or calls the Save methods to rewrite flags. Each Save method first runs its matching
 * Clear method to reset one flag column for the object, optionally limited to categories of one
 * type, and then sets the flag again for each id passed in. The static lookups resolve
 * category-topic ids from category and topic names or ids and use no instance state.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using Microsoft.ApplicationBlocks.Data;
using System.Web;
using System.Data.SqlClient;

namespace Renmenex.Contact {
    #region Summary
    /// <summary>
    /// Public Properties     
    /// 
    ///     ObjID
    /// 
    /// Methods
    /// 
    ///     TopicList
    ///     CategoryList
    ///     NewsletterCategoryList
    ///     KampagnenCategoryList
    /// </summary>
    #endregion
    public class Categories {
        /// <summary>
        /// Keyed by category-topic id; each value is a comma-separated list of language ids, read
        /// through LanguagesInTopic. SaveTopicList only uses it when it is non-null and the setting
        /// individualTopicLanguage is "1". The setter accepts null, which LanguagesInTopic does not
        /// check for.
        /// </summary>
        public Dictionary<string, string> LanguageCheckedList {
            get { return mLanguageCheckedList; }
            set { mLanguageCheckedList = value; }
        }
        private Dictionary<string, string> mLanguageCheckedList = new Dictionary<string, string>();
        /// <summary>
        /// The ids are kept as strings and "0" means unset. Load and the Save methods compare the
        /// raw string against "0", while any id placed into SQL text goes through NumericId first.
        /// </summary>
        public string ObjID = "0";
        public string ContactID = "0";
        public string LanguageID = "0";
        public bool AndCondition = false;

        /// <summary>
        /// Filled only by Load; the matching properties return null until Load has run.
        /// </summary>
        DataSet mTopicList;
        DataSet mCategoryList;
        DataSet mKampagnenCategoryList;
        DataSet mNewsletterCategoryList;
        DataSet mProductSearchCategoryList;
        DataSet mContactSearchCategoryList;

        public Categories() {
        }

        /// <summary>
        /// Which topic query runs depends on the ids. With ObjID and ContactID both set, it reads
        /// that contact's topics for the object. With only ObjID set, it reads the object's topics.
        /// With ObjID "0", it reads the contact's topics. The other five lists ignore ObjID.
        /// NumericId throws on a non-numeric id before any query is sent.
        /// </summary>
        public void Load() {
            string languageId = NumericId(LanguageID);
            string contactId = NumericId(ContactID);
            if (ObjID != "0") {
                if (ContactID != "0") {
                    mTopicList = DB.GetDataset("NL_ListContactObjTopicsAdmin " + languageId + "," + contactId + "," + NumericId(ObjID));
                } else {
                    mTopicList = DB.GetDataset("NL_ListObjTopicsAdmin " + languageId + "," + NumericId(ObjID));
                }
            } else {
                mTopicList = DB.GetDataset("NL_ListContactTopicsAdmin " + languageId + "," + contactId);
            }
            mCategoryList = DB.GetDataset("NL_ListContactCategoriesAdmin " + languageId + "," + contactId);
            // The trailing number is the procedure's type argument: 1 fills NewsletterCategoryList
            // and 2 fills KampagnenCategoryList.
            mNewsletterCategoryList = DB.GetDataset("NL_ListContactCategoriesTypeAdmin " + languageId + "," + contactId + ", 1");
            mKampagnenCategoryList = DB.GetDataset("NL_ListContactCategoriesTypeAdmin " + languageId + "," + contactId + ", 2");
            // These two lists depend only on the language: type 12 fills ProductSearchCategoryList
            // and type 11 fills ContactSearchCategoryList.
            mProductSearchCategoryList = DB.GetDataset("NL_ListCategoriesTypeAdmin " + languageId + ", 12");
            mContactSearchCategoryList = DB.GetDataset("NL_ListCategoriesTypeAdmin " + languageId + ", 11");
        }

        public DataSet TopicList {
            get { return mTopicList; }
        }

        public DataSet CategoryList {
            get { return mCategoryList; }
        }

        public DataSet NewsletterCategoryList {
            get { return mNewsletterCategoryList; }
        }

        public DataSet KampagnenCategoryList {
            get { return mKampagnenCategoryList; }
        }
        public DataSet ProductSearchCategoryList {
            get { return mProductSearchCategoryList; }
        }
        public DataSet ContactSearchCategoryList {
            get { return mContactSearchCategoryList; }
        }
         /// <summary>
         /// Resets the mandatory flag on every category-topic of the object whose category has the
         /// given type, then sets it for each id in catMandatory. A null array leaves everything
         /// cleared. The try surrounds the whole loop, so the first failing id stops the remaining
         /// ones while earlier writes stay in place, and no error reaches the caller.
         /// </summary>
         public void SaveMandatoryList(String[] catMandatory,int type){
             try {
                 this.ClearMandatoryList(type);
                 if (catMandatory != null) {
                     for (int i = 0; i < catMandatory.Length; i++) {
                         DB.ExecuteNonQuery("EXEC NL_SaveMandatoryObjCategory @CatTopicId, @ObjId, 1",
                             new SqlParameter("@CatTopicId", catMandatory[i]),
                             new SqlParameter("@ObjId", this.ObjID));
                     }
                 }
            } catch { }
        }

         /// <summary>
         /// Same clear-then-set pattern as SaveMandatoryList, applied to the LockVisibleForEditor
         /// flag.
         /// </summary>
         public void SaveLockVisibleList(String[] catLockVisible, int type)
         {
             try
             {
                 this.ClearLockVisibleList(type);
                 if (catLockVisible != null)
                 {
                     for (int i = 0; i < catLockVisible.Length; i++)
                     {
                         DB.ExecuteNonQuery("EXEC NL_SaveLockVisibleObjCategory @CatTopicId, @ObjId, 1",
                             new SqlParameter("@CatTopicId", catLockVisible[i]),
                             new SqlParameter("@ObjId", this.ObjID));
                     }
                 }
             }
             catch { }
         }

        /// <summary>
        /// The subquery limits the reset to rows whose category-topic belongs to a category of the
        /// given type. The int is concatenated into the SQL text, while the object id is passed as
        /// a parameter.
        /// </summary>
        public void ClearLockVisibleList(int type) {
            DB.ExecuteNonQuery("update NL_OBJ_CATEGORIES_TOPICS set LockVisibleForEditor=0 Where fk_obj_id = @ObjId AND fk_categories_topics_id in (select categories_topics_id from NL_categories inner join NL_categories_topics on (categories_id=fk_categories_id) where NL_categories.type=" + type + ")",
                new SqlParameter("@ObjId", ObjID));
         }
        /// <summary>
        /// Same subquery as ClearLockVisibleList, resetting the mandatory column instead.
        /// </summary>
        public void ClearMandatoryList(int type) {
             DB.ExecuteNonQuery("update NL_OBJ_CATEGORIES_TOPICS set mandatory=0 Where fk_obj_id = @ObjId AND fk_categories_topics_id in (select categories_topics_id from NL_categories inner join NL_categories_topics on (categories_id=fk_categories_id) where NL_categories.type=" + type + ")",
                 new SqlParameter("@ObjId", ObjID));
         }
        /// <summary>
        /// Writes checked topics for the contact when ContactID is set, otherwise for the object
        /// when ObjID is set; with both "0" nothing happens. A type above -1 first clears only
        /// topics of that category type, and -1 clears all of them. Each id has its own try, so a
        /// failing id is skipped and the loop goes on.
        /// </summary>
        public void SaveTopicList(String[] catTopic, Int32 type) {
            if (ContactID != "0") {
                if (type > -1) {
                    ClearTopicList(type);
                }else {
                    ClearTopicList();
                }
                if (catTopic != null) {
                    for (int i = 0; i < catTopic.Length; i++) {
                        try {
                            // Example: with individualTopicLanguage "1" and
                            // LanguageCheckedList["15"] = "1,3,", LanguagesInTopic gives
                            // ["1","3"]. Two extended rows are written, for languages 1 and 3,
                            // followed by one plain row. A value yielding no languages, such as
                            // ",", writes neither kind of row for that topic.
                            if (LanguageCheckedList != null && LanguageCheckedList.ContainsKey(catTopic[i]) && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1") {
                                string[] Languages = LanguagesInTopic(catTopic[i]);
                                foreach(string Language in Languages) {
                                    DB.ExecuteNonQuery("EXEC NL_SaveContactCategoryTopic_Extended @CatTopicId, @ContactId, 1, @LanguageId",
                                        new SqlParameter("@CatTopicId", catTopic[i]),
                                        new SqlParameter("@ContactId", ContactID),
                                        new SqlParameter("@LanguageId", Language));
                                }
                                if (Languages.Length > 0) DB.ExecuteNonQuery("EXEC NL_SaveContactCategoryTopic @CatTopicId, @ContactId, 1",
                                    new SqlParameter("@CatTopicId", catTopic[i]),
                                    new SqlParameter("@ContactId", ContactID));
                            }else {
                                DB.ExecuteNonQuery("EXEC NL_SaveContactCategoryTopic @CatTopicId, @ContactId, 1",
                                    new SqlParameter("@CatTopicId", catTopic[i]),
                                    new SqlParameter("@ContactId", ContactID));
                            }
                        } catch { }
                    }
                }
            } else {
                // Object branch: only NL_SaveObjCategory is called, and LanguageCheckedList is not
                // consulted.
                if (ObjID != "0") {
                    if (type > -1) {
                        ClearTopicList(type);
                    }else {
                        ClearTopicList();
                    }

                    if (catTopic != null) {
                        for (int i = 0; i < catTopic.Length; i++) {
                            try {
                                DB.ExecuteNonQuery("EXEC NL_SaveObjCategory @CatTopicId, @ObjId, 1",
                                    new SqlParameter("@CatTopicId", catTopic[i]),
                                    new SqlParameter("@ObjId", ObjID));
                            } catch { }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Passes -1, which makes SaveTopicList clear all topics rather than one category type.
        /// </summary>
        public void SaveTopicList(String[] catTopic) {
            SaveTopicList(catTopic, -1);
        }

        /// <summary>
        /// For a contact, this hands ContactID, parsed by Int32.Parse, to
        /// CategoriesTopics.ClearTopicList; Int32.Parse throws on non-numeric or out-of-range text.
        /// For an object, it resets the checked flag on all of the object's rows.
        /// </summary>
        public void ClearTopicList() {
            if (ContactID != "0") {
                Renmenex.Contact.CategoriesTopics.ClearTopicList(Int32.Parse(ContactID));
            } else {
                DB.ExecuteNonQuery("update NL_OBJ_CATEGORIES_TOPICS set checked=0 Where fk_obj_id = @ObjId", 
                    new SqlParameter("ObjId", ObjID));
            }
        }

        /// <summary>
        /// The contact branch makes the same call as the parameterless overload, so type narrows
        /// the reset only for objects.
        /// </summary>
        public void ClearTopicList(int type) {
            if (ContactID != "0") {
                Renmenex.Contact.CategoriesTopics.ClearTopicList(Int32.Parse(ContactID));
            } else {
                DB.ExecuteNonQuery("update NL_OBJ_CATEGORIES_TOPICS set checked=0 Where fk_obj_id = @ObjID " +
                    "AND fk_categories_topics_id in (select categories_topics_id from NL_categories inner join " +
                    "NL_categories_topics on (categories_id=fk_categories_id) where NL_categories.type=" + type + ")",
                    new SqlParameter("ObjId", ObjID),
                    new SqlParameter("ContactId", ContactID));
            }
        }

        public void SaveVisibleTopicList(String[] catTopic) {
            SaveVisibleTopicList(catTopic, -1);
        }

        /// <summary>
        /// Runs only when ObjID is set. A type of -1 clears visibility on all of the object's rows,
        /// and any other type clears only rows in categories of that type. Each id is then flagged
        /// visible inside its own try.
        /// </summary>
        public void SaveVisibleTopicList(String[] catTopic, Int32 type) {
            if (ObjID != "0") {
                if (type > -1) {
                    ClearVisibleTopicList(type);
                }else {
                    ClearVisibleTopicList();
                }

                if (catTopic != null) {
                    for (int i = 0; i < catTopic.Length; i++) {
                        try {
                            DB.ExecuteNonQuery("EXEC NL_SaveVisibleObjCategory @CatTopicId, @ObjId, 1",
                                new SqlParameter("@CatTopicId", catTopic[i]),
                                new SqlParameter("@ObjId", ObjID));
                        } catch { }
                    }
                }
            }
        }

        /// <summary>
        /// Resets visible on every row of the object, whatever the category type.
        /// </summary>
        public void ClearVisibleTopicList() {
            DB.ExecuteNonQuery("Update NL_OBJ_CATEGORIES_TOPICS Set visible = 0 Where fk_obj_id = @ObjId",
                new SqlParameter("@ObjId", ObjID));
        }

        public void ClearVisibleTopicList(int type) {
            DB.ExecuteNonQuery("Update NL_OBJ_CATEGORIES_TOPICS Set visible = 0 Where fk_obj_id = @ObjId AND fk_categories_topics_id in (select categories_topics_id from NL_categories inner join NL_categories_topics on (categories_id=fk_categories_id) where NL_categories.type=" + type + ")",
                new SqlParameter("@ObjId", ObjID));
        }

        /// <summary>
        /// Adds visible flags without clearing first, so earlier flags remain. catTopic must not be
        /// null, and nothing is caught here, so one failing id ends the loop and the exception
        /// reaches the caller.
        /// </summary>
        public void SaveVisibleCategories(String[] catTopic) {
            if (ObjID != "0") {
                for (int i = 0; i < catTopic.Length; i++) {
                    DB.ExecuteNonQuery("EXEC NL_SaveVisibleObjCategory @CatTopicId, @ObjId, 1",
                        new SqlParameter("@CatTopicId", catTopic[i]),
                        new SqlParameter("@ObjId", ObjID));
                }
            }
        }

        /// <summary>
        /// Resets PasswordCheck on the object's rows in categories of the given type;
        /// SavePasswordCheckList runs this first.
        /// </summary>
        public void ClearPasswordCheck(int type) {
            DB.ExecuteNonQuery("Update NL_OBJ_CATEGORIES_TOPICS Set PasswordCheck = 0 Where fk_obj_id = @ObjId AND fk_categories_topics_id in (select categories_topics_id from NL_categories inner join NL_categories_topics on (categories_id=fk_categories_id) where NL_categories.type=" + type + ")",
                new SqlParameter("@ObjId", ObjID));
        }

        /// <summary>
        /// Clear-then-set pattern over a List. A null or empty list leaves the flags cleared, and a
        /// single try around everything means the first failure silently stops the remaining items.
        /// </summary>
        public void SavePasswordCheckList(List<String> passwordCheckList, int type)
        {
            try
            {
                this.ClearPasswordCheck(type);
                if (passwordCheckList != null && passwordCheckList.Count > 0)
                {
                    foreach (string item in passwordCheckList)
                    {
                        DB.ExecuteNonQuery("EXEC NL_SavePasswordCheck @CatTopicId, @ObjId, 1",
                            new SqlParameter("@CatTopicId", item),
                            new SqlParameter("@ObjId", this.ObjID));
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Resets LoginCheck in the same way ClearPasswordCheck resets PasswordCheck.
        /// </summary>
        public void ClearLoginCheck(int type) {
            DB.ExecuteNonQuery("Update NL_OBJ_CATEGORIES_TOPICS Set LoginCheck = 0 Where fk_obj_id = @ObjId AND fk_categories_topics_id in (select categories_topics_id from NL_categories inner join NL_categories_topics on (categories_id=fk_categories_id) where NL_categories.type=" + type + ")",
                new SqlParameter("@ObjId", ObjID));
        }

        /// <summary>
        /// Same pattern as SavePasswordCheckList, calling NL_SaveLoginCheck for each item.
        /// </summary>
        public void SaveLoginCheckList(List<String> loginCheckList, int type) {
            try {
                this.ClearLoginCheck(type);
                if (loginCheckList != null && loginCheckList.Count > 0) {
                    foreach (string item in loginCheckList) {
                        DB.ExecuteNonQuery("EXEC NL_SaveLoginCheck @CatTopicId, @ObjId, 1",
                            new SqlParameter("@CatTopicId", item),
                            new SqlParameter("@ObjId", this.ObjID));
                    }
                }
            } catch { }
        }
        /// <summary>
        /// Returns, as a string, the first category-topic id whose topic text equals topic. A null
        /// topic is sent as an empty string. An empty categoryID leaves the category unfiltered;
        /// any other value adds a filter on fk_categories_id.
        /// </summary>
        public static string getTopicID(string topic, string categoryID) {
            string ID = "";

            List<SqlParameter> param = new List<SqlParameter>();
            param.Add(new SqlParameter("@topic", topic ?? ""));

            string sqlStr = "SELECT top 1 NL_CATEGORIES_TOPICS.categories_topics_id FROM NL_TOPICS INNER JOIN " +
                            "NL_CATEGORIES_TOPICS ON NL_TOPICS.topics_id = NL_CATEGORIES_TOPICS.fk_topics_id " +
                            "WHERE NL_TOPICS.topics = @topic ";
            if (categoryID != "") {
                sqlStr += " AND fk_categories_id = @categoryID";
                param.Add(new SqlParameter("@categoryID", categoryID));
            }
            ID = DB.ExecuteScalar(sqlStr, param.ToArray()).ToString();

            return ID;
        }

        /// <summary>
        /// The four overloads query the same view by any mix of category name or id and topic name
        /// or id. Names are sent as NVarChar of 50 characters for the category and 100 for the
        /// topic. Any exception, including a failed conversion of the result, returns 0, so a
        /// caller cannot tell an error apart from an id of 0.
        /// </summary>
        public static int GetCategoryTopicIdByCategoryTopic(string _aCategory, string _aTopic) {
            try {
                SqlParameter[] param = new SqlParameter[2];
                param[0] = new SqlParameter("@aCategory", SqlDbType.NVarChar, 50);
                param[0].Value = _aCategory;
                param[1] = new SqlParameter("@aTopic", SqlDbType.NVarChar, 100);
                param[1].Value = _aTopic;

                string sqlStr = "SELECT TOP 1 Categories_Topics_Id FROM udvw_SERV_GetCategoryTopic " +
                                "WHERE Categories = @aCategory AND Topics = @aTopic";

                return Convert.ToInt32(DB.ExecuteScalar(sqlStr, param));
            } catch (Exception) {
                return 0;
            }
        }
        /// <summary>
        /// Both values are sent as Int parameters and matched against the id columns.
        /// </summary>
        public static int GetCategoryTopicIdByCategoryTopic(int _aCategoryId, int _aTopicId) {
            try {
                SqlParameter[] param = new SqlParameter[2];
                param[0] = new SqlParameter("@aCategoryId", SqlDbType.Int);
                param[0].Value = _aCategoryId;
                param[1] = new SqlParameter("@aTopicId", SqlDbType.Int);
                param[1].Value = _aTopicId;

                string sqlStr = "SELECT TOP 1 Categories_Topics_Id FROM udvw_SERV_GetCategoryTopic " +
                                "WHERE Categories_Id = @aCategoryId AND Topics_Id = @aTopicId";

                return Convert.ToInt32(DB.ExecuteScalar(sqlStr, param));
            } catch (Exception) {
                return 0;
            }
        }
        /// <summary>
        /// Category matched by name, topic by id.
        /// </summary>
        public static int GetCategoryTopicIdByCategoryTopic(string _aCategory, int _aTopicId) {
            try {
                SqlParameter[] param = new SqlParameter[2];
                param[0] = new SqlParameter("@aCategory", SqlDbType.NVarChar, 50);
                param[0].Value = _aCategory;
                param[1] = new SqlParameter("@aTopicId", SqlDbType.Int);
                param[1].Value = _aTopicId;

                string sqlStr = "SELECT TOP 1 Categories_Topics_Id FROM udvw_SERV_GetCategoryTopic " +
                                "WHERE Categories = @aCategory AND Topics_Id = @aTopicId";

                return Convert.ToInt32(DB.ExecuteScalar(sqlStr, param));
            } catch (Exception) {
                return 0;
            }
        }
        /// <summary>
        /// Category matched by id, topic by name.
        /// </summary>
        public static int GetCategoryTopicIdByCategoryTopic(int _aCategoryId, string _aTopic) {
            try {
                SqlParameter[] param = new SqlParameter[2];
                param[0] = new SqlParameter("@aCategoryId", SqlDbType.Int);
                param[0].Value = _aCategoryId;
                param[1] = new SqlParameter("@aTopic", SqlDbType.NVarChar, 100);
                param[1].Value = _aTopic;

                string sqlStr = "SELECT TOP 1 Categories_Topics_Id FROM udvw_SERV_GetCategoryTopic " +
                                "WHERE Categories_Id = @aCategoryId AND Topics = @aTopic";

                return Convert.ToInt32(DB.ExecuteScalar(sqlStr, param));
            } catch (Exception) {
                return 0;
            }
        }

        /// <summary>
        /// Stores SearchID as fk_search_id on one category-topic row; getSearchID reads it back.
        /// </summary>
        public void setSearchID(string CatTopicID, string SearchID) {
            DB.ExecuteNonQuery("UPDATE NL_CATEGORIES_TOPICS " +
                       "SET fk_search_id = @SearchId " +
                       "WHERE categories_topics_id = @CatTopicId",
                       new SqlParameter("@SearchId", SearchID),
                       new SqlParameter("@CatTopicId", CatTopicID));
        }
        /// <summary>
        /// Returns 0 when the query or the conversion throws.
        /// </summary>
        public int getSearchID(string CatTopicID) {
            int returnValue = 0;
            string sqlStr = "SELECT fk_search_id FROM NL_CATEGORIES_TOPICS WHERE (categories_topics_id = @CatTopicId)";
            try {
                returnValue = Convert.ToInt32(DB.ExecuteScalar(sqlStr, new SqlParameter("@CatTopicId", CatTopicID)));
            }catch {
                returnValue = 0;
            }
            return returnValue;
        }

        /// <summary>
        /// Deletes in dependency order: language rows (only when individualTopicLanguage is "1")
        /// and contact rows first, then the topic id is read, then the category-topic row and
        /// finally the topic row. A non-numeric CatTopicID makes NumericId throw at the read step,
        /// after the contact rows are already gone.
        /// </summary>
        public void ClearTopicContactList(string CatTopicID) {
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1") DB.ExecuteNonQuery("DELETE FROM NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES WHERE (fk_categories_topics_id = @CatTopicId)", new SqlParameter("@CatTopicId", CatTopicID));
            DB.ExecuteNonQuery("DELETE FROM NL_CONTACT_CATEGORIES_TOPICS WHERE (fk_categories_topics_id = @CatTopicId)", new SqlParameter("@CatTopicId", CatTopicID));

            // CategoriesTopics aus  NL_CATEGORIES_TOPICS holen, Topic anhand dessen ID holen
            string topicID = DB.GetScalar("SELECT fk_topics_id FROM NL_CATEGORIES_TOPICS WHERE (categories_topics_id = " + NumericId(CatTopicID) + ")").ToString();

            // The topic id has to be read before this delete, because it is taken from this row.
            DB.ExecuteNonQuery("DELETE FROM NL_CATEGORIES_TOPICS WHERE (categories_topics_id = @CatTopicId)", new SqlParameter("@CatTopicId", CatTopicID));

            //Topic aus der NL_TOPICS loeschen
            DB.ExecuteNonQuery("DELETE FROM NL_TOPICS WHERE (topics_id = @TopicId)", new SqlParameter("@TopicId", topicID));

        }

        /// <summary>
        /// Splits the stored value on commas and drops empty entries; a missing key or a null value
        /// returns an empty array. LanguageCheckedList itself must not be null here.
        /// </summary>
        public string[] LanguagesInTopic(string topicID) {
            if (LanguageCheckedList.ContainsKey(topicID) && LanguageCheckedList[topicID]!=null)
                return LanguageCheckedList[topicID].Split(",".ToCharArray(),StringSplitOptions.RemoveEmptyEntries);
            else return new string[0];
        }

        /// <summary>
        /// Parses the value as Int64 in the invariant culture and prints it back. For example, "
        /// 42" gives "42", "+7" gives "7" and "007" gives "7". Text that is not an integer throws
        /// FormatException, and a number beyond the Int64 range throws OverflowException.
        /// </summary>
        private static string NumericId(string value) {
            return Int64.Parse(value, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture)
                .ToString(System.Globalization.CultureInfo.InvariantCulture);
        }

    }
}
