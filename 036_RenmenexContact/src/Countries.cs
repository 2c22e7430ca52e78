/*
 * Holds the countries of one language in a typed collection, ordered by position and then name;
 * unless ShowAll is set only visible countries are loaded. The two-argument constructor loads at
 * once, while the default one leaves the list empty with language 0.
 */
using System.Collections;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    /// <summary>
    /// Description of Countries.
    /// </summary>
    public class Countries : CollectionBase
    {
        public bool ShowAll { get; set; }
        
        public int LanguageID { get; set; }
   
		public Countries ()
		{
            LanguageID = 0;
            ShowAll=false;
        }

        public Countries(int languageId, bool showAll)
        {
            this.LanguageID = languageId;
            this.ShowAll = showAll;
            this.Load();
        }

        public void Add(Country country)
        {
            this.List.Add(country);
        }
        
		public Country this [int index] 
		{
			get 
			{
				return (Country) List [index];
			}
			set 
			{
				this.List [index] = value;
			}
		}

        /// <summary>
        /// Appends without clearing, so each call adds the whole set again.
        /// </summary>
        public void Load()
        {
            // Example: with ShowAll false the text reads "WHERE  visible = 1 AND fk_language_id =
            // @Language ORDER BY position DESC, country ASC"; with ShowAll true only the language
            // filter stays.
            string sql = "SELECT * FROM NL_COUNTRY WHERE ";
            if (!ShowAll) sql += " visible = 1 AND ";
            sql += "fk_language_id = @Language ORDER BY position DESC, country ASC";

            var reader = DB.ExecuteReader(sql, new SqlParameter("Language", this.LanguageID));
            while (reader.Read())
            {
                this.Add(new Country
                    {
                        ID = DBTools.ToInt32(reader["country_id"]),
                        CountryName = DBTools.ToString(reader["country"]),
                        CountryCode = DBTools.ToString(reader["country_code"]),
                        ISOA2 = DBTools.ToString(reader["ISOA2"]),
                        ISOA3 = DBTools.ToString(reader["ISOA3"]),
                        LanguageID = DBTools.ToInt32(reader["fk_language_id"])
                    });
            }

            reader.Close();
        }
    }
}
