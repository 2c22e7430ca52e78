/*
 * Holds the contact statuses of one language as a list, read from NL_CONTACTSTATUS with the row
 * whose contactstatus_id is 99 left out; only the constructor that takes a language ID loads at
 * once.
 */
using System.Collections.Generic;
using Renmenex.Utility;

namespace Renmenex.Contact
{
    public class ContactStates : List<ContactStatus>
    {
        public ContactStates()
        {
            LanguageID = 0;
        }

        public ContactStates(int languageId)
        {
            LanguageID = languageId;
            Load();
        }

        public int LanguageID { get; set; }

        /// <summary>
        /// Appends rows without clearing the list first, so a second call adds every status again.
        /// </summary>
        public void Load()
        {
            var reader = DB.ExecuteReader(
                    "SELECT * FROM NL_CONTACTSTATUS WHERE fk_language_id = @LanguageId AND contactstatus_id <> 99",
                    new System.Data.SqlClient.SqlParameter("LanguageId", LanguageID));
            while (reader.Read())
            {
               var status = new ContactStatus
                    {
                        ID = DBTools.ToInt32(reader["contactstatus_id"]),
                        LanguageID = DBTools.ToInt32(reader["fk_language_id"]),
                        ContactStatusName = DBTools.ToString(reader["contactstatus"])
                    };
                Add(status);
            }

            reader.Close();
        }   
    }
}
