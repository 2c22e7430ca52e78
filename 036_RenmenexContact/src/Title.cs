/*
 * Title holds one row of NL_TITLE, and its Load fills in the title text by ID and LanguageID.
 * Titles passes the table name NL_TITLE to the LoadableList base constructors and supplies the
 * mapping from a reader row to a Title.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    #region Title
    public class Title
    {
        private int _id;
        public int ID
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }
        private string _titlename;
        public string Titlename
        {
            get
            {
                return _titlename;
            }
            set
            {
                _titlename = value;
            }
        }
        private int _status;
        public int Status
        {
            get
            {
                return _status;
            }
            set
            {
                _status = value;
            }
        }
        private int _languageid;
        public int LanguageID
        {
            get
            {
                return _languageid;
            }
            set
            {
                _languageid = value;
            }
        }
        /// <summary>
        /// An ID of 0 skips the query. If no row matches the ID in this language, Titlename keeps
        /// its old value. Only the title text is read here; Status stays unchanged.
        /// </summary>
        public void Load()
        {
            if (ID != 0)
            {
                // Both values are integers turned into text, so only digits and an optional sign
                // reach the query.
                string sql = "SELECT * FROM NL_TITLE WHERE title_id=" + ID.ToString() + " and fk_language_id = " + LanguageID.ToString() ;
                SqlDataReader reader = DB.ExecuteReader(sql);
                if (reader.Read())
                {
                    Titlename = DBTools.ToString(reader["title"]);
                }
                reader.Close();
            }
        }
    }
    #endregion

    #region Titles
    public class Titles : LoadableList<Title>
    {
        public Titles() : base(  "NL_TITLE")
        {
        }

        public Titles(int languageId, bool showAll): base(languageId, showAll, "NL_TITLE")
        {
        }

        /// <summary>
        /// Reads the current row by column name. The base query must therefore return title_id,
        /// fk_language_id, title and status.
        /// </summary>
        protected override Title ReadReaderToObject(SqlDataReader reader)
        {
            return new Title()
            {
                ID = DBTools.ToInt32(reader["title_id"]),
                LanguageID = DBTools.ToInt32(reader["fk_language_id"]),
                Titlename = DBTools.ToString(reader["title"]),
                Status = DBTools.ToInt32(reader["status"])
            };
        }
    }
    #endregion
}
