/*
 * Loads every row of SUPPORT_PRIORITY_TYPE into a list of SupportPriority items when the list is
 * constructed, and lets callers look an item up by priority. Each item holds response, feedback
 * and solution times, each with a flag read from the matching fixed column.
 */
using System.Collections.Generic;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using Renmenex.Reporting;

namespace Reporting
{
    public class SupportPriority
    {
        private string mPriorityName;
        private int mResponseTime;
        private int mFeedbackTime;
        private int mSolutionTime;

        private bool mResponseTimeFixed;
        private bool mFeedbackTimeFixed;
        private bool mSolutionTimeFixed;

        private Renmenex.Reporting.Enums.Priority mPriorityID;

        public Renmenex.Reporting.Enums.Priority PriorityID
        {
            get { return mPriorityID; }
            set { mPriorityID = value; }
        }
        public string PriorityName
        {
            get { return mPriorityName; }
            set { mPriorityName = value; }
        }
        public int ResponseTime
        {
            get { return mResponseTime; }
            set { mResponseTime = value; }
        }
        public int FeedbackTime
        {
            get { return mFeedbackTime; }
            set { mFeedbackTime = value; }
        }
        public int SolutionTime
        {
            get { return mSolutionTime; }
            set { mSolutionTime = value; }
        }

        public bool ResponseTimeFixed
        {
            get { return mResponseTimeFixed; }
            set { mResponseTimeFixed = value; }
        }
        public bool FeedbackTimeFixed
        {
            get { return mFeedbackTimeFixed; }
            set { mFeedbackTimeFixed = value; }
        }
        public bool SolutionTimeFixed
        {
            get { return mSolutionTimeFixed; }
            set { mSolutionTimeFixed = value; }
        }
    }

    public class SupportPriorities : List<SupportPriority>
    {
        /// <summary>
        /// The query runs in the constructor, so each new SupportPriorities reads the table at that
        /// moment, and rows are added in the order the reader returns them.
        /// </summary>
        public SupportPriorities()
            : base()
        {
            base.Clear();
            string sql = SQLHelper.SQL_Select("*", "SUPPORT_PRIORITY_TYPE");
            using (SqlDataReader reader = SQLHelper.ExecuteReader(sql))
            {
                while (reader.Read())
                {
                    SupportPriority item = new SupportPriority();
                    // The column value is unboxed straight to the enum, so it must hold exactly
                    // the enum's underlying type. The other columns go through the DB conversion
                    // helpers.
                    item.PriorityID = (Renmenex.Reporting.Enums.Priority)reader["priority_type_id"];
                    item.PriorityName = DB.ToString(reader["name"]);
                    item.ResponseTime = DB.ToInt32(reader["response_time"]);
                    item.FeedbackTime = DB.ToInt32(reader["feedback_time"]);
                    item.SolutionTime = DB.ToInt32(reader["solution_time"]);
                    item.ResponseTimeFixed = DB.ToBoolean(reader["response_time_fixed"]);
                    item.FeedbackTimeFixed = DB.ToBoolean(reader["feedback_time_fixed"]);
                    item.SolutionTimeFixed = DB.ToBoolean(reader["solution_time_fixed"]);
                    Add(item);
                }
                reader.Close();
            }

        }

        /// <summary>
        /// Scans the list in order and returns the first item with the given priority, or null when
        /// the table had no such row, so callers have to check for null.
        /// </summary>
        public SupportPriority GetPriority(Renmenex.Reporting.Enums.Priority priority)
        {
            foreach (SupportPriority prio in this)
            {
                if (prio.PriorityID == priority)
                    return prio;
            }

            return null;
        }
    }

}
