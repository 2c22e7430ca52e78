/*
 * Reads every row of the LANGUAGE table from the catalog named by the caller and appends one
 * Language per row, converting each column through the DB helpers.
 */
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Renmenex.CUManager
{
    public class Languages: List<Language>
    {
        public Languages()
        { }

        /// <summary>
        /// Rows are added to whatever the list already holds, because nothing is cleared first. A
        /// DBNull active column becomes false, and a DBNull name becomes an empty string.
        /// </summary>
        public void Load(string DBName)
        {

            string SQLString = "SELECT * FROM dbo.LANGUAGE";

            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(DB.GetConStr(DBName), SQLString))
            {
                while (DataReader.Read())
                {
                    Language lang = new Language();
                    lang.LanguageID = DB.ToInt32(DataReader["language_id"]);
                    lang.Name = DB.ToString(DataReader["name"]);
                    lang.Active = DB.ToBoolean(DataReader["active"]);
                    Add(lang);
                }

                DataReader.Close();
            }
        }
    }
}
