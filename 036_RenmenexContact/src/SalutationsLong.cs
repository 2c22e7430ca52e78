using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
    /// <summary>
    /// A collection of Salutation
    /// </summary>
    public class SalutationsLong: LoadableList<SalutationLong>
    {
        /// <summary>
        /// Create a new Instance of the Salutation collection.
        /// </summary>
        public SalutationsLong()
            : base("NL_SALUTATIONLONG")
        {
        }


        /// <summary>
        /// Create a new Instance of the Salutation collection and filter by Display.
        /// </summary>
        /// <param name="showAll">flag which to filter by status.(all or active)</param>
        /// <param name="languageId">Relevant Language ID</param>
        public SalutationsLong(bool showAll, int languageId)
            : base(languageId, showAll, "NL_SALUTATIONLONG")
        {
 
        }
        /// <summary>
        /// Konvertieren eines SqlDataReader (Ein einzelner Datenzeile) in eine SalutationLonginstanz. 
        /// </summary>
        /// <param name="reader">Der Reader</param>
        /// <returns>Das ergebnis der Konversion in das Objekt.</returns>
        protected override SalutationLong ReadReaderToObject(SqlDataReader reader)
        {
            // Maps one row of NL_SALUTATIONLONG by column name, so a renamed column fails here
            // when read. The plural comes from column "salutationLongX", not from a column named
            // like the property. Status is stored unchanged; filtering to active rows happens in
            // the loading base class when showAll is false.
            return new SalutationLong
            {
                ID = DBTools.ToInt32(reader["salutationLong_id"]),
                SalutationLongSingular = DBTools.ToString(reader["salutationLong"]),
                SalutationLongPlural = DBTools.ToString(reader["salutationLongX"]),
                SalutationLongText = DBTools.ToString(reader["salutationLong_text"]),
                Status = DBTools.ToInt32(reader["status"]),
                SexID = DBTools.ToInt32(reader["fk_sex_id"]),
                LanguageID = DBTools.ToInt32(reader["fk_language_id"])
            };
        }
    }
}
