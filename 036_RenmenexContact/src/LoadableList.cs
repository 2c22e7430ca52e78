/*
 * Gives List subclasses a generic loader. Load selects every column of TableName for LanguageID
 * and keeps only status 1 rows unless ShowAll is set. It then appends Sorting and turns each row
 * into an item through the ReadReaderToObject override. Constructors without a language only store
 * settings; those with a language load at once.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
    public class LoadableList<T> : List<T>
    {
        #region Constructors
        public LoadableList(string tableName)
            : this(tableName, null)
        {
        }

        public LoadableList(int languageId, bool showAll, string tableName) : this(languageId, showAll, tableName, null)
        {
        }
        #endregion

        #region Public Properties

        public bool ShowAll { get; set; }
        public int LanguageID { get; set; }
        #endregion

        #region Protected Properties
        protected string TableName = null;
        protected string Sorting = "";
        #endregion

        public LoadableList(string tableName, string sortString)
        {
            LanguageID = 0;
            ShowAll = false;
            TableName = tableName;
            Sorting = sortString;
        }
        /// <summary>
        /// Load runs inside this constructor, so a derived class's ReadReaderToObject override
        /// executes before the derived constructor body and must not rely on state that body sets.
        /// </summary>
        public LoadableList(int languageId, bool showAll, string tableName, string sortString)
        {
            LanguageID = languageId;
            ShowAll = showAll;
            TableName = tableName;
            Sorting = sortString;
            Load();
        }
        
        #region Loading Methods
        public virtual void Load()
        {
            if (string.IsNullOrEmpty(TableName))
            {
                throw new NullReferenceException(
                    "The field TableName can not be empty, to implement the generic load method of LoadableList<T> it must be passed in the constructor.");
            }
            // Example: table NL_INVESTORTYPE with ShowAll false and no sorting gives SELECT * FROM
            // NL_INVESTORTYPE WHERE fk_language_id = @LanguageId  AND status = 1.
            string sqlCmd = String.Format("SELECT * FROM {0} WHERE fk_language_id = @LanguageId ", TableName);

            if (!ShowAll)
            {
                sqlCmd += " AND status = 1 ";
            }

            if (!String.IsNullOrEmpty(Sorting))
            {
                // Sorting is appended verbatim after a trailing space, so it must be a complete
                // clause such as an ORDER BY.
                sqlCmd += Sorting;
            }

            SqlDataReader reader = DB.ExecuteReader(sqlCmd, new SqlParameter("LanguageId", LanguageID));

            while (reader.Read())
            {
                // Rows are added without clearing the list first, so calling Load twice duplicates
                // every item.
                Add(ReadReaderToObject(reader));
            }
            reader.Close();
        }

        protected virtual T ReadReaderToObject(SqlDataReader reader)
        {
            throw new NotImplementedException(
                "The method ReadReaderToObject should be implement on the derived class, it can not be called when not implemented on the class that derives from LoadableList<T>.");
        }
        #endregion
        
        }
}
