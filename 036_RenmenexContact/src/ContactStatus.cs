/*
 * Maps one NL_ContactStatus row, keyed by contactstatus_id, onto a loadable object.
 */
namespace Renmenex.Contact
{
    /// <summary>
    /// Description of ContactStatus.
    /// </summary>
    public class ContactStatus : LoadableObject
    {
        public ContactStatus ()
        {
            TableName = "NL_ContactStatus";
            IdColumn = "contactstatus_id";
        }

        public string ContactStatusName { get; set; }
        
        /// <summary>
        /// Reads only the status name; ContactStates fills ID and LanguageID itself.
        /// </summary>
        protected override void ReadReader(System.Data.SqlClient.SqlDataReader reader)
        {
            this.ContactStatusName = DBTools.ToString(reader["contactstatus"]);
        }
    }
}
