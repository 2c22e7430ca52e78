/*
 * Reads and writes rows of NL_CATEGORIES keyed by category ID and language, finds or creates
 * topics under a category, and declares a plain data holder for a category/topic/language list.
 * Category keeps its values in private fields with defaults: the default language from UtilCommon,
 * status 1 and type 1. Load overwrites those fields only when a row is found. FindTopic,
 * CreateTopic and Save all use the current mID and mLanguageID, so Load or the ID and LanguageID
 * setters must run first.
 */
using System;
using Renmenex.ContentUpdate;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    public class Category
    {

        private string mName;
        private int mID = 0;
        private int mLanguageID = UtilCommon.GetDefaultLanguage();
        private int mStatus = 1;
        private int mType = 1;

        public Category()
        {

        }

        /// <summary>
        /// If no row matches, the fields keep their defaults, so ID stays 0 and Name stays null.
        /// </summary>
        public Category(int categoryID, int languageID)
        {
            Load(categoryID, languageID);
        }

        /// <summary>
        /// A category row is identified by the pair of ID and language, the same pair the Save
        /// update filters on.
        /// </summary>
        public void Load(int categoryID, int languageID)
        {
            string qry = "SELECT categories_id, categories, status, fk_language_id, type FROM  NL_CATEGORIES" +
                @" WHERE  categories_id = @CategoryID AND fk_language_id = @LanguageID";

            SqlParameter[] prms = new SqlParameter[] {
				new SqlParameter("@CategoryID", (object)categoryID),
                new SqlParameter("@LanguageID", (object)languageID)
				
			};
            
			SqlDataReader sdr = DB.ExecuteReader(qry, prms);
            if (sdr.Read())
            {
                mID = Convert.ToInt32(sdr["categories_id"]);
                mName = sdr["categories"].ToString();
                mLanguageID = Convert.ToInt32(sdr["fk_language_id"]);
                mStatus = Convert.ToInt32(sdr["status"]);
                mType = Convert.ToInt32(sdr["type"]);
            }
            sdr.Close();
        }

        /// <summary>
        /// True when at least one row exists for this ID and language pair.
        /// </summary>
        public static bool CategoryIDExists(int categoryID, int languageID)
        {
            bool toRet = false;
            SqlParameter[] prms = new SqlParameter[] {
				new SqlParameter("@CategoryID", (object)categoryID),
                new SqlParameter("@LanguageID", (object)languageID)
				
			};
            string qry = "SELECT categories_id FROM  NL_CATEGORIES" +
                @" WHERE  categories_id = @CategoryID AND fk_language_id = @LanguageID";
            SqlDataReader sdr = DB.ExecuteReader(qry, prms);
            if (sdr.Read())
            {
                toRet = true;
            }
            sdr.Close();
            return toRet;
        }

        /// <summary>
        /// Updates when mID is non-zero and already stored for mLanguageID; otherwise inserts. With
        /// mID 0, a new ID is taken from createNextID first. A non-zero ID not yet stored in this
        /// language is inserted under that same ID, adding the category in another language.
        /// </summary>
        public void Save()
        {
            string qry;

            if (mID != 0 && CategoryIDExists(mID, mLanguageID))
            {
				qry = @"Update NL_CATEGORIES SET categories=@Name, status=@Status , type=@Type " +
					" WHERE  (categories_id = @CategoryID AND fk_language_id=@LanguageID)";
            }
            else
            {
                if (mID == 0)
                {
					mID = createNextID();
                }
                qry = @"Insert into NL_CATEGORIES  (categories_id,categories, status, fk_language_id, type ) VALUES " +
                @"( @CategoryID,@Name,@Status,@LanguageID,@Type) ";
            }

            SqlParameter[] prms = new SqlParameter[] {
				new SqlParameter("@CategoryID", (object)mID),
                new SqlParameter("@Name", (object)mName),
				new SqlParameter("@Status", (object)mStatus),
				new SqlParameter("@LanguageID", (object)mLanguageID),
				new SqlParameter("@Type", (object)mType)
				
			};

            DB.ExecuteNonQuery(qry,prms);
        }

        /// <summary>
        /// Returns the highest categories_id across all languages plus one, or 1 when the table is
        /// empty; for example, a highest ID of 41 gives 42.
        /// </summary>
        private int createNextID()
        {
            int toRet = 0;
            string qry = " SELECT top 1 categories_id " +
                " FROM NL_CATEGORIES Order by categories_id DESC";
            SqlDataReader reader = DB.ExecuteReader(qry);

            if (reader.Read())
            {
                toRet = Convert.ToInt32(reader["categories_id"]);
            }
            reader.Close();
            return toRet + 1;
        }

        /// <summary>
        /// Returns the first topic with exactly this name in the category and language. When none
        /// matches, a new Topic is returned whose fields this method never set, so callers check
        /// its IDs rather than testing for null.
        /// </summary>
        public Topic FindTopic(string topicName)
        {
            Topic toRet = new Topic();
            string qry = @"SELECT top 1 NL_CATEGORIES_TOPICS.categories_topics_id, NL_TOPICS.topics_id 
                            FROM NL_TOPICS INNER JOIN NL_CATEGORIES_TOPICS 
                            ON NL_TOPICS.topics_id = NL_CATEGORIES_TOPICS.fk_topics_id 
                            WHERE (NL_TOPICS.topics = @Name) AND 
                            (NL_CATEGORIES_TOPICS.fk_categories_id = @CategoryID) AND (NL_TOPICS.fk_language_id = @LanguageID)";

            SqlParameter[] prms = new SqlParameter[] {
				new SqlParameter("@CategoryID", (object)mID),
                new SqlParameter("@Name", (object)topicName),
                new SqlParameter("@LanguageID", (object)mLanguageID)
				
			};

            SqlDataReader sdr = DB.ExecuteReader(qry, prms);
            if (sdr.Read())
            {
                toRet.CategoryTopicID = Convert.ToInt32(sdr["categories_topics_id"]);
                toRet.Id = Convert.ToInt32(sdr["topics_id"]);
                toRet.Name = topicName;
                toRet.LanguageID = mLanguageID;
                toRet.CategoryID = mID;
            }
            sdr.Close();
            return toRet;
           
        }

        /// <summary>
        /// Saves a new topic in this category and language at once. No check for an existing topic
        /// with that name is made here; FindTopic performs that lookup.
        /// </summary>
        public Topic CreateTopic(string topicName)
        {
            Topic toRet = new Topic();
            toRet.CategoryID = mID;
            toRet.LanguageID = mLanguageID;
            toRet.Name = topicName;
            toRet.Save();
            return toRet;
        }

        #region "Properties"
        public int ID
        {
            get { return mID; }
            set { mID = value; }
        }

		public int Type
		{
			get { return mType; }
			set { mType = value; }
		}

		public int Status
		{
			get { return mStatus; }
			set { mStatus = value; }
		}

        public int LanguageID
        {
            get { return mLanguageID; }
            set { mLanguageID = value; }
        }

        public string Name
        {
            get { return mName; }
            set { mName = value; }
        }

        #endregion
    }

	/// <summary>
	/// Plain row object for a category/topic/language list. The nullable IDs let any of them be
	/// absent, and IsCategory marks category rows.
	/// </summary>
	public class CategoryTopicLanguageListItem
	{
		public int? CategoryTopicId { get; set; }

		public int? CategoryId { get; set; }

		public int? TopicId { get; set; }

		public int? LanguageId { get; set; }

		public int Level { get; set; }

		public string Title { get; set; }

		public bool ShowCheckbox { get; set; }

		public bool Checked { get; set; }
		public bool IsCategory { get; set; }
		public bool IndividualLanguages { get; set; }

		/// <summary>
		/// Argument order differs from property order: level comes first and the checked flag is
		/// named check.
		/// </summary>
		public CategoryTopicLanguageListItem(int level, int? categoryTopicId, int? categoryId, int? topicId, int? languageId, string title, bool showCheckbox, bool check, bool isCategory, bool individualLanguages)
	    {
	        CategoryTopicId = categoryTopicId;
	        CategoryId = categoryId;
	        TopicId = topicId;
	        LanguageId = languageId;
	        Level = level;
	        Title = title;
	        ShowCheckbox = showCheckbox;
	        Checked = check;
	        IsCategory = isCategory;
	        IndividualLanguages = individualLanguages;
	    }

	}
}
