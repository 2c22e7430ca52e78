/*
 * Keeps the contact assignments of one category topic in step with the result of a saved search.
 * The topic's category type picks the source: type 12 uses the products of the order whose id is
 * the topic's search id, and other types run the stored search of a contact. Load reads the topic
 * details for CatTopicID. SetCategories then collects the matching contacts, marks the topic's
 * existing assignments unchecked, saves the new ones according to the topic's type and deletes
 * what stayed unchecked. CatTopicID must be set before CategoryType is first read, because that
 * value is fetched once and cached.
 */
using System;
using System.Data.SqlClient;
using Renmenex.Utility;
using Renmenex.Shop;

namespace Renmenex.Contact
{
    public class SearchTopic
    {
        public SearchTopic()
        {
        }
        public SearchTopic(int catTopicId)
        {
            // CatTopicID is set before Load, so the CategoryType lookup inside Load uses it.
            CatTopicID = catTopicId;
            Load();
        }

        #region Constructors
        #endregion

        #region Properties
        public int CatTopicID { get; set; }
        public int ContactID { get; set; }
        public int SearchID { get; set; }
        /// <summary>
        /// Filled lazily by findCategoryType on first read. Because 0 means not yet known, a lookup
        /// that yields 0 is repeated on every read.
        /// </summary>
        public int CategoryType
        {
            get
            {
                if (mCategoryType == 0)
                {
                    mCategoryType = findCategoryType();
                }
                return mCategoryType;
            }
            set
            {
                mCategoryType = value;
            }
        }

        /// <summary>
        /// Created once from ContactID on first read and then kept, so ContactID should hold its
        /// final value before the first access.
        /// </summary>
        public Contact SearchContact
        {
            get
            {
                if (mSearchContact == null)
                {
                    mSearchContact = new Contact(ContactID.ToString());
                }
                return mSearchContact;
            }
        }
        #endregion

        #region Methods
        public void Load()
        {
            // A CatTopicID of 0 does nothing.
            if (CatTopicID != 0)
            {
                SqlDataReader reader;
                // For category type 12 the topic row itself holds the search id. For other types
                // the contact is found through NL_CONTACT_CATEGORIES_TOPICS, limited to contacts
                // whose fk_contactstatus_id is 100.
                if (CategoryType == 12)
                {
                    reader = DB.ExecuteReader("SELECT * FROM NL_CATEGORIES_TOPICS WHERE (categories_topics_id = @CatTopicID )", new SqlParameter("CatTopicID", CatTopicID));
                    if (reader.Read())
                    {
                        SearchID = DBTools.ToInt32(reader["fk_search_id"]);
                        CatTopicID = DBTools.ToInt32(reader["categories_topics_id"]);
                        // The topic's type column becomes mSearchType, which later chooses the
                        // branch in setContactCategories.
                        mSearchType = DBTools.ToInt32(reader["type"]);

                    }
                }
                else
                {
                    reader = DB.ExecuteReader(@"SELECT c.contact_id, NL_CATEGORIES_TOPICS.type, NL_CATEGORIES_TOPICS.categories_topics_id
                            FROM NL_CONTACT_CATEGORIES_TOPICS INNER JOIN
                            NL_CONTACT c ON NL_CONTACT_CATEGORIES_TOPICS.fk_contact_id = c.contact_id INNER JOIN
                            NL_CATEGORIES_TOPICS ON NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id = NL_CATEGORIES_TOPICS.categories_topics_id
                            WHERE   (c.fk_contactstatus_id = 100) AND (NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id = @CatTopicID )", new SqlParameter("CatTopicID", CatTopicID));
                    // Only the first matching contact is taken; if none matches, ContactID and
                    // mSearchType keep their values.
                    if (reader.Read())
                    {
                        ContactID = DBTools.ToInt32(reader["contact_id"]);
                        CatTopicID = DBTools.ToInt32(reader["categories_topics_id"]);
                        mSearchType = DBTools.ToInt32(reader["type"]);
                    }
                }
                reader.Close();
            }
        }

        public void SetCategories()
        {
            if (CategoryType == 12)
            {
                // SearchID is used as the order id, so Load should have run on a category type 12
                // topic first.
                Order order = new Order(SearchID);
                string productOKIDs = "";
                string productNOKIDs = "";
                // Splits the order's products into two ';'-joined id lists by status. With
                // products 4 and 9 at status 1 and product 7 at any other status, productOKIDs is
                // "4;9" and productNOKIDs is "7".
                foreach (Product product in order.OrderProducts)
                {
                    if (product.Status == 1)
                    {
                        if (productOKIDs != "")
                            productOKIDs += ";";
                        productOKIDs += product.ID.ToString();
                    }
                    else
                    {
                        if (productNOKIDs != "")
                            productNOKIDs += ";";
                        productNOKIDs += product.ID.ToString();
                    }
                }
                // ProductContact receives the other-status list first and the status 1 list
                // second, and its DataSet supplies the contact rows. mSearchType, as set by Load,
                // decides how each row is expanded.
                setContactCategories(SearchContact.ProductContact(productNOKIDs, productOKIDs), CatTopicID, mSearchType);

            }
            else
            {
                // The search contact's data is loaded before its stored search runs, and the
                // search result becomes the new assignment list.
                SearchContact.Load(ContactID.ToString());
                setContactCategories(SearchContact.Search(), CatTopicID, mSearchType);
            }
        }

        private int findCategoryType()
        {
            // 11 is returned when the topic has no linked category row.
            int returnResult = 11;
            SqlDataReader reader = DB.ExecuteReader(@"SELECT NL_CATEGORIES.type FROM NL_CATEGORIES INNER JOIN NL_CATEGORIES_TOPICS ON NL_CATEGORIES.categories_id = NL_CATEGORIES_TOPICS.fk_categories_id WHERE (NL_CATEGORIES_TOPICS.categories_topics_id = @CatTopicID )", 
                new SqlParameter("CatTopicID", CatTopicID));
            if (reader.Read())
            {
                returnResult = DBTools.ToInt32(reader["type"]);
            }
            reader.Close();

            return returnResult;
        }

        private void saveContactCategoryTopic(int catTopicID, object contactID)
        {
            // Runs NL_SaveContactCategoryTopic with a fixed third argument of 1. contactID is an
            // object because callers pass both ids from Contact objects and text from result rows.
            DB.ExecuteNonQuery(@"NL_SaveContactCategoryTopic @CatTopicID, @ContactID, 1", new SqlParameter("CatTopicID", (object)catTopicID), new SqlParameter("ContactID", contactID));
        }

        private void setContactCategories(System.Data.DataSet DSSearch, int catTopicID, int Type)
        {
            // Mark step: every assignment of this topic is set to checked = 0 except the search
            // contact's own rows, which are left as they are.
            DB.ExecuteNonQuery(@"UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = 0 WHERE (fk_contact_id <> @ContactID) AND (fk_categories_topics_id = @CatTopicID)", new SqlParameter("ContactID", (object)ContactID), new SqlParameter("CatTopicID", (object)catTopicID));

            // Type decides which contacts each result row stands for: 1 adds the row contact's
            // employees, 2 its employers, 3 its employers plus the row contact, 4 its employees
            // plus the row contact, and any other value only the row contact.
            switch (Type)
            {
                case 1:
                    // Only the first table of the DataSet is read.
                    foreach (System.Data.DataRow row in DSSearch.Tables[0].Rows)
                    {
                        Contact companyContact = new Contact(row["contact_id"].ToString());
                        foreach (Contact companyContactEmployee in companyContact.Employees)
                        {
                            // Each save sits in its own try with an empty catch, so a failing
                            // contact is passed over and the loop goes on.
                            try
                            {
                                saveContactCategoryTopic(catTopicID, companyContactEmployee.ContactID);
                            }
                            catch
                            {
                            }
                        }
                    }
                    break;
                case 2:
                    foreach (System.Data.DataRow row in DSSearch.Tables[0].Rows)
                    {
                        Contact personalContact = new Contact(row["contact_id"].ToString());
                        foreach (Contact personalContactEmployer in personalContact.Employers)
                        {
                            try
                            {
                                saveContactCategoryTopic(catTopicID, personalContactEmployer.ContactID);
                            }
                            catch
                            {
                            }
                        }
                    }
                    break;
                case 3:
                    foreach (System.Data.DataRow row in DSSearch.Tables[0].Rows)
                    {
                        Contact personalContactCompany = new Contact(row["contact_id"].ToString());
                        foreach (Contact personalContactEmployer in personalContactCompany.Employers)
                        {
                            try
                            {
                                saveContactCategoryTopic(catTopicID, personalContactEmployer.ContactID);
                            }
                            catch
                            {
                            }
                        }
                        try
                        {
                            // Besides its employers, the row contact itself is assigned to the
                            // topic.
                            saveContactCategoryTopic(catTopicID, row["contact_id"].ToString());
                        }
                        catch
                        {
                        }
                    }
                    break;
                case 4:
                    foreach (System.Data.DataRow row in DSSearch.Tables[0].Rows)
                    {
                        Contact companyContactCompany = new Contact(row["contact_id"].ToString());
                        foreach (Contact companyContactEmployee in companyContactCompany.Employees)
                        {
                            try
                            {
                                saveContactCategoryTopic(catTopicID, companyContactEmployee.ContactID);
                            }
                            catch
                            {
                            }
                        }
                        try
                        {
                            // Besides its employees, the row contact itself is assigned to the
                            // topic.
                            saveContactCategoryTopic(catTopicID, row["contact_id"].ToString());
                        }
                        catch
                        {
                        }
                    }
                    break;
                default:
                    foreach (System.Data.DataRow row in DSSearch.Tables[0].Rows)
                    {
                        try
                        {
                            saveContactCategoryTopic(catTopicID, row["contact_id"].ToString());
                        }
                        catch
                        {
                        }
                    }
                    break;
            }
            // Sweep step: deletes this topic's assignments whose checked flag is still 0 after the
            // saves above.
            DB.ExecuteNonQuery(@"DELETE FROM NL_CONTACT_CATEGORIES_TOPICS WHERE (checked = 0) AND (fk_categories_topics_id = @CatTopicID)", new SqlParameter("CatTopicID", (object)catTopicID));
        }
        #endregion

        #region Member
        /// <summary>
        /// Topic type read by Load; it chooses the expansion branch in setContactCategories.
        /// </summary>
        private int mSearchType;
        private Contact mSearchContact;
        /// <summary>
        /// 0 marks the category type as not yet looked up.
        /// </summary>
        private int mCategoryType = 0;
        #endregion
    }
}
