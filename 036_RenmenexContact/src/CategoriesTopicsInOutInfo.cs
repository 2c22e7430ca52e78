/*
 * Reads a contact's category topics through two stored procedures and collects them as a list of
 * item objects. The two- and three-argument constructors store the filter values and load at once:
 * the two-argument one runs the subscribe query and the three-argument one runs the unsubscribe
 * query, which also filters by delivery. After the default constructor, a caller sets ContactID,
 * LanguageID and, for unsubscribe, DeliveryID, then calls a load method. The filter properties can
 * be set from outside but only read inside the class.
 */
using System;
using System.Collections.Generic;
using Renmenex.Utility;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    public class CategoriesTopicsInOutInfo
    {
        /// <summary>
        /// Topic starts as an empty string rather than null, and the ids start at 0; Created is
        /// left at DateTime's default value.
        /// </summary>
        public CategoriesTopicsInOutInfo()
        {
            this.Topic = "";
            DeliveryID = 0;
            ContactID = 0;
            CategoryTopicID = 0;
        }
        public int CategoryTopicID { get; set; }
        public int ContactID { get; set; }
        public int DeliveryID { get; set; }
        public string Topic { get; set; }
        public DateTime Created { get; set; }
    }

    /// <summary>
    /// The filter values live on the list itself, so each load method reads whatever was last
    /// assigned to them.
    /// </summary>
    public class CategoriesTopicsInOutInfos : List<CategoriesTopicsInOutInfo>
    {
        public CategoriesTopicsInOutInfos()
        {
            LanguageID = 0;
            DeliveryID = 0;
            ContactID = 0;
        }
        /// <summary>
        /// DeliveryID is fixed at 0 here because the subscribe query does not take a delivery
        /// parameter.
        /// </summary>
        public CategoriesTopicsInOutInfos(int contactID, int languageID)
        {
            DeliveryID = 0;
            ContactID = contactID;
            LanguageID = languageID;
            Load_Subscribe();
        }

        public CategoriesTopicsInOutInfos(int contactID, int deliveryID, int languageID)
        {
            ContactID = contactID;
            DeliveryID = deliveryID;
            LanguageID = languageID;
            Load_Unsubscribe();
        }

        public int ContactID { private get; set; }
        public int DeliveryID { private get; set; }
        public int LanguageID { private get; set; }

        /// <summary>
        /// The parameter values are assigned by array index, so the index order must match the
        /// order of the array entries. New rows are appended without clearing the list first, so
        /// calling this twice adds the same rows again.
        /// </summary>
        public void Load_Unsubscribe()
        {
            SqlParameter[] parameters =                {
                    new SqlParameter("@LanguageID", System.Data.SqlDbType.Int),
                    new SqlParameter("@ContactID", System.Data.SqlDbType.Int),
                    new SqlParameter("@DeliveryID", System.Data.SqlDbType.Int)
            };

            parameters[0].Value = LanguageID;
            parameters[1].Value = ContactID;
            parameters[2].Value = DeliveryID;

            // The using block disposes the reader even if a column conversion throws partway
            // through the rows.
            using (SqlDataReader reader = DB.GetReader("NL_ListContactCategoryTopicUnsubscribe", parameters))
            {
                while (reader.Read())
                {
                    CategoriesTopicsInOutInfo categoriesTopicsIn = new CategoriesTopicsInOutInfo();

                    categoriesTopicsIn.CategoryTopicID = DBTools.ToInt32(reader["fk_categories_topics_id"]);
                    categoriesTopicsIn.ContactID = DBTools.ToInt32(reader["fk_contact_id"]);
                    categoriesTopicsIn.DeliveryID = DBTools.ToInt32(reader["fk_delivery_id"]);
                    categoriesTopicsIn.Topic = DBTools.ToString(reader["Topic"]);
                    categoriesTopicsIn.Created = DBTools.ToDateTime(reader["created"]);


                    Add(categoriesTopicsIn);
                }
                reader.Close();
            }

        }

        /// <summary>
        /// No delivery column is read here, so each loaded item keeps the DeliveryID of 0 set by
        /// its constructor.
        /// </summary>
        public void Load_Subscribe()
        {
            SqlParameter[] parameters =                {                    
                    new SqlParameter("@LanguageID", System.Data.SqlDbType.Int),
                    new SqlParameter("@ContactID", System.Data.SqlDbType.Int)
            };

            parameters[0].Value = LanguageID;
            parameters[1].Value = ContactID;

            using (SqlDataReader reader = DB.GetReader("NL_ListContactCategoryTopicSubscribe", parameters))
            {
                while (reader.Read())
                {
                    CategoriesTopicsInOutInfo categoriesTopicsIn = new CategoriesTopicsInOutInfo();

                    categoriesTopicsIn.CategoryTopicID = DBTools.ToInt32(reader["fk_categories_topics_id"]);
                    categoriesTopicsIn.ContactID = DBTools.ToInt32(reader["fk_contact_id"]);
                    categoriesTopicsIn.Topic = DBTools.ToString(reader["Topic"]);
                    categoriesTopicsIn.Created = DBTools.ToDateTime(reader["created"]);


                    Add(categoriesTopicsIn);
                }
                reader.Close();
            }
        }
    }
}
