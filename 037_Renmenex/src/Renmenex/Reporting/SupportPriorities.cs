/*
 * Loads every row of SUPPORT_PRIORITY_TYPE into a list of SupportPriority objects when
 * constructed, and looks entries up by their Priority value.
 */
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace Renmenex.Reporting
{
    public class SupportPriorities : List<SupportPriority>
    {
        public SupportPriorities()
        {
            Clear();
            string strSQL = SQLHelper.SQL_Select("*", "SUPPORT_PRIORITY_TYPE");

            using (SqlDataReader rdr = SQLHelper.ExecuteReader(strSQL))
            {
                while (rdr.Read())
                {
                    SupportPriority prior = new SupportPriority();

                    // The cast unboxes the raw column value, so it works only when the column
                    // arrives as an int. A smallint value or a DBNull would throw
                    // InvalidCastException.
                    prior.PriorityID = (Enums.Priority)rdr["priority_type_id"];
                    prior.PriorityName = DB.ToString(rdr["name"]);
                    prior.ResponseTime = DB.ToInt32(rdr["response_time"]);
                    prior.FeedbackTime = DB.ToInt32(rdr["feedback_time"]);
                    prior.SolutionTime = DB.ToInt32(rdr["solution_time"]);
                    prior.ResponseTimeFixed = DB.ToBoolean(rdr["response_time_fixed"]);
                    prior.FeedbackTimeFixed = DB.ToBoolean(rdr["feedback_time_fixed"]);
                    prior.SolutionTimeFixed = DB.ToBoolean(rdr["solution_time_fixed"]);

                    Add(prior);
                }
                rdr.Close();
            }
        }

        /// <summary>
        /// Linear search that returns the first entry with the given priority, or null when no
        /// loaded row has it.
        /// </summary>
        public SupportPriority GetPriority(Enums.Priority priority)
        {
            foreach (SupportPriority item in this)
                if (item.PriorityID == priority)
                    return item;

            return null;
        }

    }

}
