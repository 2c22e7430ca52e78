/*
 * Reads one entry of NL_SEX through the LoadableObject base, which is given the table and id
 * column in the constructor, and copies its name, abbreviation and identifier id.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    //Instanz
    public class Sex : LoadableObject
    {
        #region Constructors

        public Sex()
        {
            TableName = "NL_SEX";
            IdColumn = "sex_id";
        }

        #endregion

        #region Properties

        public int SexIdentifierID { get; set; }
        public string SexName { get; set; }
        public string Abbreviation { get; set; }

        #endregion

        #region Methods

        protected override void ReadReader(System.Data.SqlClient.SqlDataReader reader)
        {
            SexName = DBTools.ToString(reader["sex"]);
            Abbreviation = DBTools.ToString(reader["sex_abbr"]);
            // fk_sexidentifier_id is kept as a plain int; no related object is built from it.
            SexIdentifierID = DBTools.ToInt32(reader["fk_sexidentifier_id"]);

        }

        #endregion
    }
}
