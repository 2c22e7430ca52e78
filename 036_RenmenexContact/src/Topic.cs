/*
 * Topic reads and writes a topic in NL_TOPICS, where each row is one topic in one language, and
 * its link to a category in NL_CATEGORIES_TOPICS. The two-argument constructor loads a topic with
 * its first category link. Save writes the name row and then, if CategoryID is set but no link is
 * known, finds or creates the link and stores its id in CategoryTopicID. CopyTopicObjectVisibility
 * relies on that link id, so it is called after Save or after loading. Topics lists the category
 * links recorded for one contact.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Contact
{
    public class Topic
    {
        private int _Id;
        public int Id
        {
            get { return _Id; }
            set { _Id = value; }
        }
        private int _Status;
        public int Status
        {
            get { return _Status; }
            set { _Status = value; }
        }

        private bool _Optincat;
        public bool OptInCat
        {
            get { return _Optincat; }
            set { _Optincat = value; }
        }
        private bool _checked;
        public bool Checked
        {
            get { return _checked; }
            set { _checked = value; }
        }
        private string _Name;
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }
           private int _categoryID;
        public int CategoryID
        {
            get { return _categoryID; }
            set { _categoryID = value; }
        }
        private int _CategoryTopicID;
        public int CategoryTopicID
        {
            get { return _CategoryTopicID; }
            set { _CategoryTopicID = value; }
        }
        private int _languageID;
        public int LanguageID
        {
            get { return _languageID; }
            set { _languageID = value; }
        }
        private string _Text;
        public string Text
        {
            get { return _Text; }
            set { _Text = value; }
        }
       

        
        /// <summary>
        /// An Id of 0 makes Save allocate a new topic id and insert.
        /// </summary>
        public Topic()
        {
            this.Id = 0;
        }
        /// <summary>
        /// Reads only the first joined row, so a topic linked to several categories gets the first
        /// link returned. If no row matches, every property stays at its default and Checked stays
        /// false; Checked is true only when a row was found.
        /// </summary>
        public Topic(int topicid, int languageid )
        {
            SqlDataReader reader = null;
            string sql = "";
            sql = "SELECT  NL_TOPICS.topics_id, NL_CATEGORIES_TOPICS.OptInCat, NL_CATEGORIES_TOPICS.status, NL_TOPICS.topics AS name, ";
            sql += "  NL_TOPICS.fk_language_id, NL_CATEGORIES_TOPICS.fk_categories_id , NL_CATEGORIES_TOPICS.categories_topics_id, NL_TOPICS.text";
            sql += " FROM     NL_TOPICS INNER JOIN";
            sql += " NL_CATEGORIES_TOPICS ON NL_TOPICS.topics_id = NL_CATEGORIES_TOPICS.fk_topics_id";
            sql += " WHERE     (NL_TOPICS.topics_id = {0}) and NL_TOPICS.fk_language_id={1}";

			// The two integers fill the {0} and {1} placeholders through string.Format.
			reader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, string.Format(sql, topicid, languageid));
			if (reader.Read())
            {
                Checked = true;
                Id = DBTools.ToInt32(reader["topics_id"]);
                Name = DBTools.ToString(reader["name"]);
                OptInCat = DBTools.ToBoolean(reader["OptInCat"]);
                Status = DBTools.ToInt32(reader["status"]);
                CategoryID = DBTools.ToInt32(reader["fk_categories_id"]);
                CategoryTopicID = DBTools.ToInt32(reader["categories_topics_id"]);
                LanguageID = languageid;
                Text = DBTools.ToString(reader["text"]);

            }
            reader.Close();
        }
        public void Load()
        {
        }
        /// <summary>
        /// Returns true when at least one row has this id in this language. Other languages are not
        /// counted.
        /// </summary>
        public static bool TopicIDExists(int topicID, int languageID)
        {
            bool exists = false;

            SqlParameter[] param = new SqlParameter[2];

            string sql = "SELECT topics_id FROM NL_TOPICS WHERE topics_id = @TopicID AND fk_language_id = @LanguageID";

            param[0] = new SqlParameter("@TopicID", topicID);
            param[1] = new SqlParameter("@LanguageID", languageID);

            SqlDataReader reader = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sql, param);
            if (reader.Read())
            {
                exists = true;
            }

            reader.Close();
            return exists;
        }
        /// <summary>
        /// Updates only when a row already exists for this Id and LanguageID. Otherwise it inserts,
        /// allocating an id only when Id is 0. For example, with Id 5, LanguageID 2 and only a
        /// language 1 row, it inserts the row (5, Name, 2). An update writes the name only; Text is
        /// never written.
        /// </summary>
        public void Save()
        {
            string sql;
            SqlParameter[] param = new SqlParameter[3];
            if (Id != 0 && TopicIDExists(Id, LanguageID))
            {
                sql = "Update NL_TOPICS SET topics=@Name  WHERE  (topics_id = @TopicID AND fk_language_id=@LanguageID)";
            }
            else
            {
                if (Id==0)
					Id = createNextID();
                sql = "Insert into NL_TOPICS  (topics_id,topics, fk_language_id) VALUES ( @TopicID,@Name,@LanguageID) ";
            }


            param[0] = new SqlParameter("@TopicID", Id);
            param[1] = new SqlParameter("@Name", Name);
            param[2] = new SqlParameter("@LanguageID", LanguageID);
            SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.Text, sql, param);
            // Link lookup or creation runs only when a category is set and no link id is held.
            // Afterwards CategoryTopicID is the found or new id, or 0.
            if (CategoryID > 0 && CategoryTopicID == 0)
            {
                CategoryTopicID = createCategoryTopicID();

            }

        }
        public void CopyTopicObjectVisibility(int sourceCategoryTopicID)
        {
            SqlParameter[] param = new SqlParameter[2];
            string sql = "INSERT INTO NL_OBJ_CATEGORIES_TOPICS\r\n (fk_categories_topics_id, fk_obj_id, visible)\r\nSELECT @TopicID , fk_obj_id, visible\r\nFROM  NL_OBJ_CATEGORIES_TOPICS S\r\nWHERE (fk_categories_topics_id = @SourceTopicID) AND S.fk_obj_id NOT IN\r\n(Select fk_obj_id From NL_OBJ_CATEGORIES_TOPICS WHERE fk_categories_topics_id = @TopicID)";
            param[0] = new SqlParameter("@TopicID", CategoryTopicID);
            param[1] = new SqlParameter("@SourceTopicID", sourceCategoryTopicID);
            SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.Text, sql, param);
        }
        /// <summary>
        /// Takes the highest topics_id across all languages and adds one. For example, a maximum of
        /// 41 gives 42, and an empty table gives 1.
        /// </summary>
        private int createNextID()
        {
            int retval = 0;
            string sql = " SELECT top 1 topics_id  FROM NL_TOPICS Order by topics_id DESC";

            SqlDataReader reader = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sql);
            if (reader.Read())
            {
                retval = Convert.ToInt32(reader["topics_id"]);
            }
            reader.Close();
            return retval+1;
        }
        /// <summary>
        /// Reuses an existing link if one exists. Otherwise it inserts one with status 1, but only
        /// when both ids are positive, and then reads it back to get the id the database gave it.
        /// Returns 0 if still none.
        /// </summary>
        private int createCategoryTopicID()
        {
            int retVal = FindCategoryTopicID(CategoryID, Id);
			if (retVal == 0 && Id > 0 && CategoryID > 0)
			{
				SqlParameter[] param = new SqlParameter[2];
				param[0] = new SqlParameter("@CategoryID", CategoryID);
				param[1] = new SqlParameter("@TopicID", Id);
				string sql = "Insert INTO   NL_CATEGORIES_TOPICS (fk_categories_id, fk_topics_id, status) VALUES (@CategoryID,@TopicID,1)";
				SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.Text, sql, param);
				retVal = FindCategoryTopicID(CategoryID, Id);
			}
            return retVal;
        }
        /// <summary>
        /// Returns the first matching link id, or 0 when the category and topic are not linked.
        /// </summary>
        public static int FindCategoryTopicID(int categoryID, int topicID)
        {
            int retVal = 0;
            SqlParameter[] param = new SqlParameter[2];
            param[0] = new SqlParameter("@CategoryID", categoryID);
            param[1] = new SqlParameter("@TopicID", topicID);
            string sql="Select categories_topics_id FROM NL_CATEGORIES_TOPICS WHERE (fk_categories_id = @CategoryID AND fk_topics_id=@TopicID)";
            SqlDataReader reader = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sql, param);
            if (reader.Read())
            {
                retVal = Convert.ToInt32(reader["categories_topics_id"]);
            }
            reader.Close();
            return retVal;
        }
    }

    /// <summary>
    /// Filled from the database as soon as it is constructed for a contact.
    /// </summary>
    public class Topics : List<Topic>
    {
        public Topics(int contactId)
        {
            Load(contactId);
        }
        /// <summary>
        /// The topics_id column here is the category-topic link id, so each Topic.Id holds a link
        /// id, not an NL_TOPICS id. The filter on fk_contact_id keeps only links recorded for this
        /// contact. The join has no language filter, so a topic stored in several languages appears
        /// once per language. Rows are appended without clearing.
        /// </summary>
        public void Load(int contactId)
        {
            SqlDataReader reader = DB.ExecuteReader("SELECT     NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id AS topics_id, NL_CONTACT_CATEGORIES_TOPICS.checked, \r\n                 NL_CATEGORIES_TOPICS.OptInCat, NL_CATEGORIES_TOPICS.status, NL_TOPICS.topics AS name \r\n                 FROM         NL_TOPICS INNER JOIN NL_CATEGORIES_TOPICS ON NL_TOPICS.topics_id = NL_CATEGORIES_TOPICS.fk_topics_id LEFT OUTER JOIN  \r\n                 NL_CONTACT_CATEGORIES_TOPICS ON NL_CATEGORIES_TOPICS.categories_topics_id = NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id \r\n                 where (fk_contact_id = @ContactId) ", new SqlParameter[] {new SqlParameter("@ContactId", contactId)});
            while (reader.Read())
            {
                Topic t = new Topic();
                // Checked comes from this contact's link row, not from whether a row was found.
                t.Checked = DBTools.ToBoolean(reader["checked"]);
                t.Id = DBTools.ToInt32(reader["topics_id"]);
                t.Name = DBTools.ToString(reader["name"]);
                t.OptInCat = DBTools.ToBoolean(reader["OptInCat"]);
                t.Status = DBTools.ToInt32(reader["status"]);
                Add(t);
            }
            reader.Close();
        }
    }
}
