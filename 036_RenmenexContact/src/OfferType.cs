/*
 * Loads the offer types of one language into a non-generic collection of OffertType objects. Only
 * the constructor that takes a language id runs Load, which reads every CR_OffertType row for that
 * language. The parameterless constructor leaves the collection empty with LanguageID 0, to be
 * filled through Add.
 */
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Collections;

namespace Renmenex.Contact
{
    //Instanz
    public class OffertType
    {
        #region Properties

        public int ID { get; set; }
        public string OffertTypeName { get; set; }
        public int LanguageID { get; set; }

        #endregion
    }

    //Collection
    public class OffertTypes : CollectionBase
    {
        #region Constructors

        public OffertTypes()
        {
            LanguageID = 0;
        }

        public OffertTypes(int languageID)
        {
            LanguageID = languageID;
            Load();
        }

        #endregion

        #region Properties

        public int LanguageID { get; set; }

        #endregion

        #region Methods

        public void Add(OffertType offertType)
        {
            // Items go into CollectionBase's inner list, which stores them as object.
            base.List.Add(offertType);
        }

        private void Load()
        {
            // Every row with the given fk_language_id is added, in the order the database returns
            // it, since no ORDER BY is given.
            SqlDataReader reader = DB.ExecuteReader("SELECT * FROM CR_OffertType WHERE fk_language_id = @LanguageId", new SqlParameter("LanguageId", LanguageID));

            while (reader.Read())
            {
                OffertType offertType = new OffertType();
                offertType.ID = DBTools.ToInt32(reader["offerttype_id"]);
                offertType.OffertTypeName = DBTools.ToString(reader["typename"]);
                offertType.LanguageID = DBTools.ToInt32(reader["fk_language_id"]);
                this.Add(offertType);
            }
            reader.Close();
        }

        #endregion
    }
}
