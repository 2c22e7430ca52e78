/*
 * Supplement and Supplements read from a family of numbered tables whose name ends in
 * SupplementNumber. For example, SupplementNumber 2 reads NL_SUPPLEMENT2. A Supplement fills only
 * its name through Load, keyed by ID and LanguageID. Supplements is a list that reads every row
 * for one language into Supplement items, optionally only those with status 1.
 */
using System;
using System.Data.SqlClient;
using System.Collections.Generic;

namespace Renmenex.Contact
{
    #region Supplement
    public class Supplement
    {
        private int _id;
        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }

        private string _supplementname;
        public string SupplementName
        {
            get { return _supplementname; }
            set { _supplementname = value; }
        }

        private int _status;
        public int Status
        {
            get { return _status; }
            set { _status = value; }
        }

        private int _supplementnumber;
        public int SupplementNumber
        {
            get { return _supplementnumber; }
            set { _supplementnumber = value; }
        }

        private int _languageid;
        public int LanguageID
        {
            get { return _languageid; }
            set { _languageid = value; }
        }
        /// <summary>
        /// Defaults to table NL_SUPPLEMENT1 unless the caller sets another number before Load.
        /// </summary>
        public Supplement()
        {
            SupplementNumber = 1;
        }
        /// <summary>
        /// Does nothing when ID is 0. If no row matches both ID and LanguageID, SupplementName
        /// keeps its previous value. Status and SupplementNumber are not read here.
        /// </summary>
        public void Load()
        {
            if (ID != 0)
            {
                // The table name is built from SupplementNumber, so a number with no matching
                // table makes the query fail.
                string sql = "SELECT * FROM NL_SUPPLEMENT" + SupplementNumber.ToString() + " WHERE supplement_id=" + ID.ToString() + " and fk_language_id = " + this.LanguageID.ToString();
                SqlDataReader reader = DB.ExecuteReader(sql);
                if (reader.Read())
                {
                    SupplementName = DBTools.ToString(reader["supplement"]);
                }
                reader.Close();
            }
        }
    }
    #endregion

    #region Supplements
    public class Supplements : List<Supplement>
    {
        /// <summary>
        /// Does not load. Callers set LanguageID, ShowAll and SupplementNumber first and then call
        /// Load, which uses language 0 by default.
        /// </summary>
        public Supplements()
        {
            ShowAll = false;
            SupplementNumber = 1;
            LanguageID = 0;
        }
        /// <summary>
        /// Loads at once, so the three values must be set before Load runs.
        /// </summary>
        public Supplements(int languageId, bool showAll, int supplementNumber)
        {
            LanguageID = languageId;
            ShowAll = showAll;
            SupplementNumber = supplementNumber;
            Load();
        }
        private Boolean _showall;
        public Boolean ShowAll
        {
            get
            {
                return _showall;
            }
            set
            {
                _showall = value;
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
        private int _supplementnumber;
        public int SupplementNumber
        {
            get {
                return _supplementnumber;
            }
            set {
                _supplementnumber = value; 
            }
        }

        /// <summary>
        /// Appends rows without clearing the list, so a second call adds the same rows again.
        /// </summary>
        public void Load()
        {
            string sql = "SELECT * FROM NL_SUPPLEMENT" + SupplementNumber.ToString() +" WHERE fk_language_id = " + LanguageID.ToString();
            if (!ShowAll)
            {
                // With ShowAll false, only rows whose status is 1 are kept. With ShowAll true,
                // every status is returned.
                sql += " AND status = 1 ";
            }
            SqlDataReader reader = DB.ExecuteReader(sql);
            while (reader.Read())
            {
                // Each item keeps the SupplementNumber 1 set by its constructor, not this list's
                // number.
                Supplement supplement = new Supplement();
                supplement.ID = DBTools.ToInt32(reader["supplement_id"]);
                supplement.LanguageID = DBTools.ToInt32(reader["fk_language_id"]);
                supplement.SupplementName = DBTools.ToString(reader["supplement"]);
                supplement.Status = DBTools.ToInt32(reader["status"]);
                Add(supplement);
            }
            reader.Close();
        }
    }
    #endregion
}
