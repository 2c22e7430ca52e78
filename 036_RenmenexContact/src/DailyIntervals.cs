/*
 * Lists DailyInterval rows from NL_COURSE_INTERVAL, passing the language ID and the interval_id
 * ordering to the generic loadable list base.
 */
namespace Renmenex.Contact
{
    /// <summary>
    /// Description of DailyIntervals.
    /// </summary>
    public class DailyIntervals : LoadableList<DailyInterval>
    {
        public DailyIntervals(int languageId)
        : base(languageId, false, "NL_COURSE_INTERVAL", "ORDER BY interval_id "){
        }

        /// <summary>
        /// Builds one interval per reader row, mapping interval_id, description, fk_language_id and
        /// status onto its properties.
        /// </summary>
        protected override DailyInterval ReadReaderToObject(System.Data.SqlClient.SqlDataReader reader)
        {
            return new DailyInterval
                {
                    ID = DBTools.ToInt32(reader["interval_id"]),
                    Description = DBTools.ToString(reader["description"]),
                    Language = DBTools.ToInt32(reader["fk_language_id"]),
                    Status = DBTools.ToBoolean(reader["status"])
                };
        }

    }
}
