/*
 * List of marital status entries from NL_MaritalStatus, built either with the base defaults or for
 * one language with a show-all flag; the override builds each item from a reader row.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    public class MaritalStates : LoadableList<MaritalStatus>
    {
        public MaritalStates() : base("NL_MaritalStatus") { }
        public MaritalStates(int languageId, bool showAll)
            : base(languageId, showAll, "NL_MaritalStatus") { }

        #region Overrides
        /// <summary>
        /// Column names must match NL_MaritalStatus; each value passes through DBTools for type
        /// conversion.
        /// </summary>
        protected override MaritalStatus ReadReaderToObject(SqlDataReader reader)
        {
            return new MaritalStatus
            {
                ID = DBTools.ToInt32(reader["marital_status_id"]),
                LanguageID = DBTools.ToInt32(reader["fk_language_id"]),
                MaritalStatusName = DBTools.ToString(reader["marital_status"]),
                Status = DBTools.ToInt32(reader["status"])
            };
        }
        #endregion


    }
}
