using System;
using System.Data.SqlClient;


namespace Renmenex.Contact
{
    /// <summary>
    /// An abstract class that all single table objects can inherit to provide a consistig wat of using a table, 
    /// this class setups the convention to have in every table an Id column that should match the namme of the class, 
    /// an columns for status and fk_language_id.
    /// </summary>
    public abstract class LoadableObject
    {
        protected string TableName;
        protected string IdColumn;
        public int ID { get; set; }
        public int Status { get; set; }
        public int LanguageID { get; set; }

        /// <summary>
        /// ID 0 means not set and skips the query. TableName and IdColumn are placed directly into
        /// the SQL and must be set by the derived class.
        /// </summary>
        public void Load()
        {
            if (ID == 0)
            {
                return;
            }
            #region SqlStatement
            var sqlCmd = String.Format(
                "SELECT * FROM {0} WHERE {1}= @Id AND fk_language_id = @LanguageId", TableName,
                IdColumn);
            #endregion
            
            SqlDataReader reader = DB.ExecuteReader(
                sqlCmd, new SqlParameter("LanguageId", LanguageID),
                new SqlParameter("Id", ID));

            if (reader.Read())
            {
                ReadReader(reader);
            }
            reader.Close();
        }

        protected virtual void ReadReader(SqlDataReader reader)
        {
            throw new NotImplementedException(
                "The method ReadReader should be implement on the derived class, it can not be called when not implemented on the class that derives from LoadableObject.");
        }
    }
}
