/*
 * Holds a list of CategoriesTopic rows read from the database, plus static helpers that record
 * which category-topics, and optionally which languages, a contact has selected, subscribed to or
 * unsubscribed from. Each instance constructor stores its filter values in the properties and then
 * calls one Load method. That method builds parameters from those properties, runs a stored
 * procedure through DB.GetReader, and appends one CategoriesTopic per row. When the setting
 * individualTopicLanguage equals "1", the loaders switch to the _Extended procedures, GetLanguages
 * returns per-topic languages, and the save and clear methods also write the per-language tables.
 * The static methods share only the four table-name fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using Microsoft.ApplicationBlocks.Data;

using Renmenex.ContentUpdate;
using System.Data;
using System.Data.SqlClient;


namespace Renmenex.Contact
{
    /// <summary>
    /// A list whose contents depend on which constructor ran. Each Load method reads the filter
    /// properties when it builds its parameters, so those properties must be set before it is
    /// called.
    /// </summary>
    [Serializable()]
    public class CategoriesTopics : List<CategoriesTopic>
    {
        /// <summary>
        /// Sets the default filters and the default language but loads nothing, so the list stays
        /// empty until a Load method is called.
        /// </summary>
        public CategoriesTopics()
        {
            ShowChecked = false;
            ParentTopicID = 0;
            ObjID = 0;
            CategoryID = 0;
            ContactID = 0;
            LanguageID = UtilCommon.GetDefaultLanguage();
        }
        /// <summary>
        /// Fills the list through LoadCategories; each entry gets only category fields, not topic
        /// fields.
        /// </summary>
        public CategoriesTopics(int languageID)
        {
            ShowChecked = false;
            ParentTopicID = 0;
            ObjID = 0;
            CategoryID = 0;
            ContactID = 0;
            LanguageID = languageID;
            LoadCategories();

        }
        /// <summary>
        /// Loads only the hidden category-topic IDs for this contact and object; every other field
        /// of the entries keeps its default.
        /// </summary>
        public CategoriesTopics(int contactID, int objID)
        {
            ShowChecked = false;
            ParentTopicID = 0;
            CategoryID = 0;
            LanguageID = UtilCommon.GetDefaultLanguage();
            ContactID = contactID;
            ObjID = objID;
            LoadHiddenContactObjTopics();
        }

        /// <summary>
        /// Loads one tree level, the topics of CategoryID under ParentTopicID for ObjID, with no
        /// contact data.
        /// </summary>
        public CategoriesTopics(int languageID, int objID, int categoryID, int parentTopicID)
        {
            ShowChecked = false;
            ContactID = 0;
            LanguageID = languageID;
            ObjID = objID;
            CategoryID = categoryID;
            ParentTopicID = parentTopicID;

            LoadObjCategoryTopicsLevel();
        }

        /// <summary>
        /// Contact-aware level load with IncludeParentRelation forced to false; ForNlRegInternal
        /// stays at its default false.
        /// </summary>
        public CategoriesTopics(int languageID, int objID, int categoryID, int parentTopicID, int contactID)
        {
            ShowChecked = false;
            LanguageID = languageID;
            ContactID = contactID;
            ObjID = objID;
            CategoryID = categoryID;
            ParentTopicID = parentTopicID;
            IncludeParentRelation = false;
            LoadContactObjCategoryTopicsLevel();
        }

        public CategoriesTopics(int languageID, int objID, int categoryID, int parentTopicID, int contactID, bool includeParentRelation, bool forNlRegInternal = false)
        {
            ShowChecked = false;
            LanguageID = languageID;
            ContactID = contactID;
            ObjID = objID;
            CategoryID = categoryID;
            ParentTopicID = parentTopicID;
            IncludeParentRelation = includeParentRelation;
            ForNlRegInternal = forNlRegInternal;

            LoadContactObjCategoryTopicsLevel();
        }
        /// <summary>
        /// Read only by LoadContactObjCategoryTopicsLevel, where true adds a seventh procedure
        /// parameter.
        /// </summary>
        public bool ForNlRegInternal { get; set; }
        public int LanguageID { get; set; }
        public int ContactID { get; set; }
        public int CategoryID { get; set; }
        public int ObjID { get; set; }
        public int ParentTopicID { get; set; }
        /// <summary>
        /// Used only by GetListObjCategoriesTopics, where it is appended to the call text as True
        /// or False.
        /// </summary>
        public bool ShowChecked { get; set; }

        public bool IncludeParentRelation { get; set; }

        /// <summary>
        /// Builds the call text from ObjID and ShowChecked and runs it on every read; the result is
        /// not cached.
        /// </summary>
        public DataSet GetListObjCategoriesTopics
        {
            get
            {
                string qry = "NL_ListObjCategoriesTobics " + ObjID + "," + ShowChecked;
                return DB.GetDataset(qry);
            }
        }

        /// <summary>
        /// Returns the category-topic IDs flagged mandatory for ObjID, re-queried on every read.
        /// </summary>
        public DataSet GetListObjMandatoryCategoriesTopics
        {
            get
            {
                string qry = @"SELECT fk_categories_topics_id " +
                             @" FROM NL_OBJ_CATEGORIES_TOPICS" +
                             @" WHERE mandatory = 1 AND fk_obj_id = " + ObjID;
                return DB.GetDataset(qry);
            }
        }

        /// <summary>
        /// True only when a mandatory row exists for ObjID and this ID and its value cast to int is
        /// positive. No row gives a null scalar and so false. For example, 12 with a mandatory row
        /// returns 12 and yields true.
        /// </summary>
        public bool IsMandatoryCategoryTopic(int categoryTopicId)
        {
            string qry = @"SELECT fk_categories_topics_id " +
                         @" FROM NL_OBJ_CATEGORIES_TOPICS" +
                         @" WHERE mandatory = 1 AND fk_obj_id = " + ObjID + @" AND fk_categories_topics_id = " + categoryTopicId;
            object queryResult = DB.ExecuteScalar(qry);
            int topicId;
            return queryResult != null && (topicId = (int)queryResult) > 0;
        }

        /// <summary>
        /// Appends one entry per row of NL_ListCategories for LanguageID without clearing first, so
        /// a second call duplicates every entry.
        /// </summary>
        public void LoadCategories()
        {
            SqlParameter[] prm =
		    {		
			    new SqlParameter("@LanguageID", SqlDbType.Int)
		    };
            prm[0].Value = LanguageID;

            const string sqlText = "NL_ListCategories";

            var dataReader = DB.GetReader(sqlText, prm);
            while (dataReader.Read())
            {
                var cat = new CategoriesTopic();

                cat.CategoryID = DBTools.ToInt32(dataReader["fk_categories_id"]);
                cat.Category = DBTools.ToString(dataReader["Category"]);
                cat.CategoryPosition = DBTools.ToInt32(dataReader["CategoryPosition"]);
                cat.CategoryTitle = DBTools.ToBoolean(dataReader["CategoryTitle"]);
                // IndividualLanguage is read only if the result set contains that column;
                // otherwise it is set to false. This lets result sets with or without the column
                // load.
                if (UtilCommon.IsExistedColumn(dataReader, "IndividualLanguage"))
                    cat.IndividualLanguage = DBTools.ToBoolean(dataReader["IndividualLanguage"]);
                else
                    cat.IndividualLanguage = false;
                Add(cat);
            }
            dataReader.Close();
        }

        /// <summary>
        /// Appends entries that carry only CategoryTopicID, one per hidden topic of ContactID and
        /// ObjID.
        /// </summary>
        public void LoadHiddenContactObjTopics()
        {
            SqlParameter[] prm =
		    {		
			    new SqlParameter("@ContactID", SqlDbType.Int),
			    new SqlParameter("@ObjID", SqlDbType.Int)
		    };
            prm[0].Value = ContactID;
            prm[1].Value = ObjID;

            const string sqlText = "NL_ListHiddenObjTopicsContact";
            var dataReader = DB.GetReader(sqlText, prm);
            while (dataReader.Read())
            {
                var topic = new CategoriesTopic
                {
                    CategoryTopicID = DBTools.ToInt32(dataReader["categories_topics_id"])
                };

                Add(topic);
            }
            dataReader.Close();
        }

        /// <summary>
        /// Reads the topics of CategoryID for ObjID whose parent is ParentTopicID, in LanguageID,
        /// and appends them.
        /// </summary>
        public void LoadObjCategoryTopicsLevel()
        {
            SqlParameter[] prm =
            {		
			    new SqlParameter("@LanguageID", SqlDbType.Int),
			    new SqlParameter("@ParentID", SqlDbType.Int),
			    new SqlParameter("@ObjID", SqlDbType.Int),
			    new SqlParameter("@CategoryID", SqlDbType.Int)
		    };
	        prm[0].Value = LanguageID;
	        prm[1].Value = ParentTopicID ;
	        prm[2].Value = ObjID ;
	        prm[3].Value = CategoryID ;

            string sqlText = "NL_ListObjCategoryTopicsLevel";
            // Only the exact string "1" selects the _Extended procedure, which receives the same
            // four parameters.
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
            {
                sqlText = @"NL_ListObjCategoryTopicsLevel_Extended";
            }
            var dataReader = DB.GetReader(sqlText, prm);
	        while (dataReader.Read())
	        {
	            var topic = new CategoriesTopic
	            {
	                CategoryTopicID = DBTools.ToInt32(dataReader["categories_topics_id"]),
	                CategoryID = DBTools.ToInt32(dataReader["fk_categories_id"]),
	                Category = DBTools.ToString(dataReader["Category"]),
	                TopicID = DBTools.ToInt32(dataReader["fk_topics_id"]),
	                Topic = DBTools.ToString(dataReader["Topic"]),
	                TopicChecked = DBTools.ToBoolean(dataReader["TopicChecked"]),
	                TopicPosition = DBTools.ToInt32(dataReader["TopicPosition"]),
	                TopicTitle = DBTools.ToString(dataReader["TopicTitle"])
	            };
	            if (UtilCommon.IsExistedColumn(dataReader, "IndividualLanguage"))
	                topic.IndividualLanguage = DBTools.ToBoolean(dataReader["IndividualLanguage"]);
	            else
	                topic.IndividualLanguage = false;
	            Add(topic);
	        }
	        dataReader.Close();
	    }

	    /// <summary>
	    /// Like LoadObjCategoryTopicsLevel, but it also sends ContactID and IncludeParentRelation
	    /// and reads the contact columns ShowText, CategoryEditText and TopicText.
	    /// </summary>
	    public void LoadContactObjCategoryTopicsLevel()
	    {
	        // The array is sized to the parameter count: 6 normally, or 7 when ForNlRegInternal is
	        // true. Slot 6 therefore exists only in that case, which matches the guarded
	        // assignment below.
	        int numParams = 6;
            if (ForNlRegInternal)
            {
                numParams++;
            }

            SqlParameter[] prm = new SqlParameter[numParams];
	        
            prm[0] = new SqlParameter("@LanguageID", SqlDbType.Int) {Value = LanguageID};
	        prm[1] = new SqlParameter("@ContactID", SqlDbType.Int) {Value = ContactID};
	        prm[2] = new SqlParameter("@ObjID", SqlDbType.Int) {Value = ObjID};
	        prm[3] = new SqlParameter("@CategoryID", SqlDbType.Int) {Value = CategoryID};
	        prm[4] = new SqlParameter("@ParentID", SqlDbType.Int) {Value = ParentTopicID};
	        // Sent as a Bit; the property is false unless the last constructor or the caller set
	        // it.
	        prm[5] = new SqlParameter("@IncludeParent", SqlDbType.Bit) {Value = IncludeParentRelation};
            if (ForNlRegInternal)
            {
                // Always true when present; when ForNlRegInternal is false the parameter is left
                // out rather than sent as false.
                prm[6] = new SqlParameter("@ForNLRegInternal", SqlDbType.Bit) { Value = true };
            }

            string sqlText = "NL_ListObjCategoryTopicsLevelContact";
	        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
	        {
                sqlText = @"NL_ListObjCategoryTopicsLevelContact_Extended";
	        }
            var dataReader = DB.GetReader(sqlText, prm);
	        while (dataReader.Read())
	        {
	            var topic = new CategoriesTopic
	            {
	                CategoryTopicID = DBTools.ToInt32(dataReader["categories_topics_id"]),
	                ShowText = DBTools.ToBoolean(dataReader["ShowText"]),
	                CategoryID = DBTools.ToInt32(dataReader["fk_categories_id"]),
	                Category = DBTools.ToString(dataReader["Category"]),
	                CategoryEditText = DBTools.ToBoolean(dataReader["CategoryEditText"]),
	                TopicID = DBTools.ToInt32(dataReader["fk_topics_id"]),
	                Topic = DBTools.ToString(dataReader["Topic"]),
	                TopicChecked = DBTools.ToBoolean(dataReader["TopicChecked"]),
	                TopicPosition = DBTools.ToInt32(dataReader["TopicPosition"]),
	                TopicTitle = DBTools.ToString(dataReader["TopicTitle"]),
	                TopicText = DBTools.ToString(dataReader["TopicText"])
	            };
	            if (UtilCommon.IsExistedColumn(dataReader, "IndividualLanguage"))
	                topic.IndividualLanguage = DBTools.ToBoolean(dataReader["IndividualLanguage"]);
	            else
	                topic.IndividualLanguage = false;
	            Add(topic);
	        }
	        dataReader.Close();
	    }

        /// <summary>
        /// Turns the rows from GetLanguages into TopicLanguage objects with name, ID and checked
        /// state. The result is an empty list when the setting is off, when no rows match, or when
        /// every row fails. A row that throws during conversion is logged and skipped, so the
        /// remaining rows are still processed.
        /// </summary>
        public List<TopicLanguage> GetTopicLanguagesByCategoryTopic(int topicId, int? contactId = null)
        {
            var retLanguages = new List<TopicLanguage>();
            var languageList = GetLanguages(topicId, contactId);

            if (languageList != null && languageList.Rows.Count > 0)
            {
                foreach (DataRow languageTable in languageList.Rows)
                {
                    int languageId;
                    bool isSelected;
                    try
                    {
                        // A null language ID skips the row; otherwise the value is cast straight
                        // to int, and a failing cast lands in the catch below.
                        if (languageTable["_CUB_LANGUAGES_ID"] != null)
                            languageId = (int) languageTable["_CUB_LANGUAGES_ID"];
                        else
                            continue;

                        if (languageTable["checked"] != null)
                        {
                            // TryParse accepts only the text True or False. Any other text, such
                            // as the literal 0 that the non-contact query returns, ends as false.
                            if (
                                !Boolean.TryParse(languageTable["checked"].ToString(),
                                    out isSelected))
                                isSelected = false;
                        }
                        else
                            isSelected = false;

                        // fullname is read with as string, so a non-string value gives a null name
                        // instead of an exception.
                        retLanguages.Add(new TopicLanguage(languageTable["fullname"] as string,
                            languageId,
                            isSelected));
                    }
                    catch (Exception ex)
                    {
                        DevLog.Write("CategoriesTopics",
                                     "CategoriesTopics.cs",
                                     "GetTopicLanguagesByCategoryTopic - adding new TopicLanguage was not successful",
                                     ex.Message);
                    }
                }
            }
            return retLanguages;
        }

        /// <summary>
        /// Returns the languages active (status 1) for topicId in LanguageID. It returns a new
        /// empty DataTable when the setting is not "1" or the dataset holds no table.
        /// </summary>
        private DataTable GetLanguages(int topicId, int? contactId = null)
        {
            string check = Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage");

            // qry for category topic language table based on category topic 
            if (check == "1")
            {
                SqlParameter[] prm;
                string qry;
                // With a contact, checked comes from that contact's language rows matched through
                // the topic's category-topic, defaulting to 0 when none exist. Without a contact,
                // checked is always 0.
                if (contactId.HasValue)
                {
                    prm = new SqlParameter[3];
                    prm[0] = new SqlParameter("@language_id", LanguageID);
                    prm[1] = new SqlParameter("@nl_topics_id", topicId);
                    prm[2] = new SqlParameter("@contact_id", contactId.Value);

                    qry = @"SELECT [_CUB_LANGUAGES_ID] 
					      , name AS fullname, isnull(l.checked,0) as checked
					 FROM ([dbo].[_CUB_TOPICS_LANGUAGES] t
					    INNER JOIN dbo.udvw_CategoryLanguages v ON t.fk_CUB_LANGUAGES_ID = v._CUB_LANGUAGES_ID) 
					    LEFT JOIN NL_CATEGORIES_TOPICS ct ON ct.fk_topics_id = t.fk_NL_topics_id
					    LEFT JOIN [dbo].[NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] l ON t.fk_CUB_LANGUAGES_ID = l.fk_CUB_Languages_Id
					      AND ct.categories_topics_id = l.fk_categories_topics_id
					      AND l.fk_contact_id = @contact_id
					 WHERE fk_language_id = @language_id AND fk_NL_topics_id = @nl_topics_id AND t.status=1";
                }
                else
                {
                    prm = new SqlParameter[2];
                    prm[0] = new SqlParameter("@language_id", LanguageID);
                    prm[1] = new SqlParameter("@nl_topics_id", topicId);

                    qry = @"SELECT [_CUB_LANGUAGES_ID]
					     , name AS fullname, 0 as checked
					FROM ([dbo].[_CUB_TOPICS_LANGUAGES] t
					   INNER JOIN dbo.udvw_CategoryLanguages v ON t.fk_CUB_LANGUAGES_ID = v._CUB_LANGUAGES_ID)
					WHERE fk_language_id = @language_id AND fk_NL_topics_id = @nl_topics_id AND t.status=1";
                }
                var ds = DB.GetDataset(qry, prm);

                if (ds.Tables.Count > 0)
                    return ds.Tables[0];
            }
            return new DataTable();
        }


        /// <summary>
        /// Replaces a contact's selections: all current selections are cleared first, then each key
        /// is saved as checked. Keys are category-topic IDs and values are language IDs. A
        /// contactId of 0 or less does nothing at all. A null or empty dictionary still clears
        /// everything.
        /// </summary>
        public static void SaveTopicList(IDictionary<int, List<int>> checkedCategoryTopics, int contactId)
        {
            if (contactId <= 0)
                return;
            ClearTopicList(contactId);

            if (null != checkedCategoryTopics && checkedCategoryTopics.Count > 0)
            {
                var individualLanguage = Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1";

                foreach (var topic in checkedCategoryTopics)
                {
                    // Language rows are written only when the setting is on and the list is
                    // non-empty. The plain row below is written for every key, so {5: [1, 2]}
                    // makes two _Extended calls and one plain call.
                    if (individualLanguage && topic.Value != null && topic.Value.Count > 0)
                    {
                        foreach (var languageId in topic.Value)
                        {
                            DB.Execute("NL_SaveContactCategoryTopic_Extended " + topic.Key + "," + contactId + ",1," +
                                   languageId);
                        }
                    }

                    DB.Execute("NL_SaveContactCategoryTopic " + topic.Key + "," +
                                contactId + ",1");
                }
            }
        }

        /// <summary>
        /// When the setting is on, unchecks every per-language row of the contact, then runs the
        /// clear procedure for that contact. A contactId of 0 or less does nothing.
        /// </summary>
        public static void ClearTopicList(int contactId)
        {
            if (contactId <= 0)
                return;

            if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
            {
                DB.ExecuteNonQuery(@"UPDATE NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES SET checked=0 Where fk_contact_id = @ContactId",
                    new SqlParameter("ContactId", contactId));
            }

            DB.ExecuteNonQuery(@"EXEC udsp_NL_Clear_CONTACT_CATEGORIES_TOPICS @ContactId",
                new SqlParameter("ContactId", contactId), new SqlParameter("@CategoryTopicIds", string.Empty));
        }

        /// <summary>
        /// Returns a CategoryTopicId column for the contact's checked rows. It returns null only if
        /// no table comes back; a contact with no checked rows gives an empty table.
        /// </summary>
        public static DataTable GetDatatableWithCheckedCatTops(int contactId)
        {
            var dataTableWithCatTops = DB.GetDataset(
                    @"SELECT fk_categories_topics_id AS [CategoryTopicId] FROM NL_CONTACT_CATEGORIES_TOPICS
                                 WHERE fk_contact_id = @fk_contact_id AND checked = 1", new SqlParameter("@fk_contact_id", contactId));

            if (dataTableWithCatTops.Tables.Count > 0)
            {
                return dataTableWithCatTops.Tables[0];
            }
            return null;
        }

        /// <summary>
        /// Delegates to SaveSubscriptionChanges, writing to the subscribe tables.
        /// </summary>
        public static void SubscribeCategoryTopicsAndLanguages(
            Dictionary<int, List<int?>> catTopicsWithLanguagesToUnsubscribe, int contactId, int formId)
        {
            SaveSubscriptionChanges(catTopicsWithLanguagesToUnsubscribe, contactId, formId);
        }
        /// <summary>
        /// Delegates to SaveSubscriptionChanges with unsubscribe set, writing to the unsubscribe
        /// tables.
        /// </summary>
        public static void UnsubscribeCategoryTopicsAndLanguages(
            Dictionary<int, List<int?>> catTopicsWithLanguagesToUnsubscribe, int contactId, int formId)
        {
            SaveSubscriptionChanges(catTopicsWithLanguagesToUnsubscribe, contactId, formId, unsubscribe: true);
        }

        /// <summary>
        /// For each category-topic key, inserts language rows and/or one standard row. A null or
        /// empty list gives only the standard row. A non-empty list gives one insert per entry,
        /// plus the standard row only if the list contains null. For example, {7: [2]} inserts just
        /// the language-2 row, while {7: [2, null]} makes two language inserts and then the
        /// standard row.
        /// </summary>
        private static void SaveSubscriptionChanges(Dictionary<int, List<int?>> catTopicsWithLanguagesToUnsubscribe, int contactId, int formId, bool unsubscribe = false)
        {
            foreach (var catTopicWithLanguages in catTopicsWithLanguagesToUnsubscribe)
            {
                var saveOnlyStandardChange = true;
                if (catTopicWithLanguages.Value != null && catTopicWithLanguages.Value.Count > 0)
                {
                    saveOnlyStandardChange = catTopicWithLanguages.Value.Contains(null);
                    foreach (var languageId in catTopicWithLanguages.Value)
                    {
                        // The table name is formatted into the SQL because an identifier cannot be
                        // passed as a parameter; the values go in as parameters. Every row gets
                        // fk_delivery_id 0 and status 1.
                        DB.ExecuteNonQuery(string.Format(@"	INSERT INTO {0} 
												(fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_CUB_Languages_Id) 
												VALUES ( @CatTopId , @ContactId ,0 , 1, @FormId , @LanguageId ) ",unsubscribe? TablenameCatTopLangUnsubscribe: TablenameCatTopLangSubscribe),
                        new SqlParameter("CatTopId", catTopicWithLanguages.Key),
                        new SqlParameter("ContactId", contactId),
                        new SqlParameter("FormId", formId),
                        new SqlParameter("LanguageId", languageId));
                    }
                }

                if (saveOnlyStandardChange)
                {
                    // Standard rows always store the literal 40 in fk_form_type_id, a column the
                    // language rows do not set.
                    DB.ExecuteNonQuery(string.Format(@" 	INSERT INTO {0} 
											(fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id, fk_form_type_id) 
											VALUES ( @CatTopId , @ContactId ,0 , 1, @FormId, 40 ) ", unsubscribe ?  TablenameCatTopUnsubscribe : TablenameCatTopSubscribe) ,
                    new SqlParameter("CatTopId", catTopicWithLanguages.Key),
                    new SqlParameter("ContactId", contactId),
                    new SqlParameter("FormId", formId));
                }
            }
        }

        public static DataTable GetDatatableWithCheckedCatTopsFromLatestChangeRequest(int contactId)
        {
            var logTableIdNullable = Contact.GetLatestCategoryHistoryID(contactId);

            if (logTableIdNullable.HasValue)
            {
                var lastCatTopWithLanguages =
                    DB.GetDataset(
                        @"SELECT categoryTopicId AS [CategoryTopicId] FROM [_CUB_log_NL_Contact_Categories] WHERE [_CUB_log_NL_Contact_id] = @contactId",
                        new SqlParameter("@contactId", logTableIdNullable.Value));

                if (lastCatTopWithLanguages.Tables.Count > 0)
                {
                    return lastCatTopWithLanguages.Tables[0];
                }
            }
            return null;
        }

	    /// <summary>
	    /// Target tables for SaveSubscriptionChanges, chosen by its unsubscribe flag.
	    /// </summary>
	    private static string TablenameCatTopLangUnsubscribe = "NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE";
        private static string TablenameCatTopLangSubscribe = "NL_CATEGORIES_TOPICS_LANGUAGES_SUBSCRIBE";
        private static string TablenameCatTopUnsubscribe = "NL_CATEGORIES_TOPICS_UNSUBSCRIBE";
        private static string TablenameCatTopSubscribe = "NL_CATEGORIES_TOPICS_SUBSCRIBE";

	    /// <summary>
	    /// Returns categories_topics_id from the first row the procedure returns for this category
	    /// and topic name, or 0 when no row is read.
	    /// </summary>
	    public static int LoadCategoryTopicID(int CategoryID, string topicName)
        {
            SqlParameter[] prm =
		    {		
			    new SqlParameter("@categoryID", SqlDbType.Int),
			    new SqlParameter("@topicName", SqlDbType.NVarChar)
		    };
            prm[0].Value = CategoryID;
            prm[1].Value = topicName;
            int i = 0;
            const string sqlText = "udsp_GetCategoryTopicID_CateID_TopicName";
            using (var dataReader = DB.GetReader(sqlText, prm))
            {
                if (dataReader.Read())
                {
                    i = DBTools.ToInt32(dataReader["categories_topics_id"]);
                }

            }

            return i;
        }

		/// <summary>
		/// Maps each child category-topic ID to its ParentIds text, which the procedure builds
		/// using the given separator. The first row for an ID wins and later duplicates are
		/// dropped. Any exception is logged and whatever was collected so far is returned, possibly
		/// an empty dictionary.
		/// </summary>
		public static Dictionary<int, string> GetCategoryTopicWithParents(int categoryId, string separator)
		{
			var toRet = new Dictionary<int, string>();
			try
			{
				SqlParameter[] prm =
				{
					new SqlParameter("@CategoryId", SqlDbType.Int),
					new SqlParameter("@Separator", SqlDbType.NVarChar)
				};
				prm[0].Value = categoryId;
				prm[1].Value = separator;

				const string sqlText = "udsp_NL_GetCategoryTopicWithParents";
				using (var dataReader = DB.GetReader(sqlText, prm))
				{
					while (dataReader.Read())
					{
						var id = DBTools.ToInt32(dataReader["fk_Categories_Topics_id_Child"]);
						if (!toRet.ContainsKey(id))
							toRet.Add(id, dataReader["ParentIds"].ToString());
					}
				}
			}
			catch (Exception ex)
			{
				DevLog.Write("GetCategoryTopicWithParents", ex.Message);
			}

			return toRet;
		}
    }

}
