/*
 * Loads investor types from the NL_InvestorType table. A single name can be loaded by id and
 * language, or, through LoadableList, every row for a language, optionally limited to status 1.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    public class InvestorType
    {
        public int ID { get; set; }
        public string InvestorTypename { get; set; }
        public int Status { get; set; }
        public int LanguageID { get; set; }
        
        public void Load()
        {
            // An ID of 0 skips the query and leaves the object unchanged.
            if (ID == 0)
            {
                return;
            }

            SqlDataReader reader = DB.ExecuteReader(
"SELECT InvestorType FROM NL_InvestorType WHERE InvestorType_id= @InvestorTypeId AND fk_language_id = @LanguageId ", new SqlParameter("LanguageId", LanguageID), new SqlParameter("InvestorTypeId", ID));

            // Only the first matching row is read; with no match, InvestorTypename keeps its prior
            // value.
            if (reader.Read())
            {
                InvestorTypename = DBTools.ToString(reader["InvestorType"]);
            }
            reader.Close();
        }
    }

    public class InvestorTypes : LoadableList<InvestorType>
    {
        /// <summary>
        /// This constructor sets the table name but does not load anything; call Load after setting
        /// LanguageID and ShowAll.
        /// </summary>
        public InvestorTypes() : base("NL_INVESTORTYPE")
        {
        }

        public InvestorTypes(int languageId, bool showAll) : base(languageId, showAll, "NL_INVESTORTYPE") { }

        protected override InvestorType ReadReaderToObject(SqlDataReader reader)
        {
            return new InvestorType
            {
                ID = DBTools.ToInt32(reader["investorType_Id"]),
                LanguageID = DBTools.ToInt32(reader["fk_language_id"]),
                InvestorTypename = DBTools.ToString(reader["investorType"]),
                Status = DBTools.ToInt32(reader["status"])
            };
        }
    }
}
