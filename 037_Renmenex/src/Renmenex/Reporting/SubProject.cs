/*
 * Loads, creates and updates rows of the SUB_PROJECT table, and answers which sub projects are
 * active on a report date, doing all database access through SQLHelper and Utility. An instance is
 * a plain property bag that the id constructor fills from SUB_PROJECT_SEARCH_VIEW, while inserts
 * and updates are static calls that take loose values rather than an instance. The active checks
 * share one date-window rule in SQL. They take the report date either from the session key
 * reportStartDate or from a caller argument, so the session-based members need a current HTTP
 * context with that key set. The dropdown helpers clear the list before filling it.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Web.UI.WebControls;
using System.Data;

namespace Renmenex.Reporting
{
    [Serializable]
    public class SubProject
    {

        /// <summary>
        /// Each field backs one property and matches a column of the sub project view or table.
        /// </summary>
        private int mSubProjectID;
        private int mMainProjectId;
        private int mCUContactID;
        private int mExpectedTime;

        private string mSubProjectName;
        private string mDescription;
        private string mStatus;

        private DateTime mStartDate;
        private DateTime mEndDate;

        /// <summary>
        /// The id constructor never sets Created, Modified or their user ids, so on a loaded
        /// instance they stay DateTime.MinValue and 0 unless a caller assigns them.
        /// </summary>
        private DateTime mCreated;
        private DateTime mModified;

        private int mCreated_UID;

        private int mModified_UID;

        private int mDefault_Verrechenbarkeit;
        private int mDefault_Service;

        #region Properties

        public int SubProjectID
        {
            get { return mSubProjectID; }
            set { mSubProjectID = value; }
        }
        public int MainProjectId
        {
            get { return mMainProjectId; }
            set { mMainProjectId = value; }
        }
        public int CUContactID
        {
            get { return mCUContactID; }
            set { mCUContactID = value; }
        }
        public int ExpectedTime
        {
            get { return mExpectedTime; }
            set { mExpectedTime = value; }
        }
        public string SubProjectName
        {
            get { return mSubProjectName; }
            set { mSubProjectName = value; }
        }

        public string Description
        {
            get { return mDescription; }
            set { mDescription = value; }
        }

        public string Status
        {
            get { return mStatus; }
            set { mStatus = value; }
        }

        public DateTime StartDate
        {
            get { return mStartDate; }
            set { mStartDate = value; }
        }

        public DateTime EndDate
        {
            get { return mEndDate; }
            set { mEndDate = value; }
        }


        public int Modified_UID
        {
            get { return mModified_UID; }
            set { mModified_UID = value; }
        }

        public int Created_UID
        {
            get { return mCreated_UID; }
            set { mCreated_UID = value; }
        }

        public DateTime Modified
        {
            get { return mModified; }
            set { mModified = value; }
        }

        public DateTime Created
        {
            get { return mCreated; }
            set { mCreated = value; }
        }

        public int Default_Verrechenbarkeit
        {
            get { return mDefault_Verrechenbarkeit; }
            set { mDefault_Verrechenbarkeit = value; }
        }

        public int Default_Service
        {
            get { return mDefault_Service; }
            set { mDefault_Service = value; }
        }

        #endregion

        public SubProject()
        {
        }

        /// <summary>
        /// Counts sub project rows with the given id whose date window contains the session's
        /// report date, and returns true for a count above zero, so an unknown id gives false. A
        /// null start date leaves the window open at the front and a null end date leaves it open
        /// at the back. For example, start day 1 and end day 10 match report days 1 through 10
        /// inclusive, an end of day 10 alone matches every day up to 10, and both null match any
        /// day.
        /// </summary>
        public static bool IsActive(string subprojectid)
        {
            string sql = @" select count(*) from sub_project where sub_project_id=@subprojectid and
                             (    (startdate IS NULL and @reportdate <= enddate) OR (enddate IS NULL and @reportdate >= startdate) or (startdate IS NULL and enddate IS NULL)  OR (@reportdate >= startdate AND @reportdate <= enddate)) ";

            // The id parameter is typed Int but receives the raw string, so the provider converts
            // it when the command runs.
            SqlParameter[] parameters = new SqlParameter[2]{
                new SqlParameter("@subprojectid", SqlDbType.Int),
                Utility.CreateParam("@reportdate", SqlDbType.SmallDateTime, System.Web.HttpContext.Current.Session["reportStartDate"])
            };
            parameters[0].Value = subprojectid;

            // The scalar is turned into an int through its string form, and int.Parse throws if
            // that text is not a number.
            int res = int.Parse(SQLHelper.GetScalar(sql, parameters).ToString());
            if (res > 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Reads the first row of SUB_PROJECT_SEARCH_VIEW for the id. With no matching row nothing
        /// is assigned, so the id stays 0, the strings stay null and the dates stay
        /// DateTime.MinValue; that is the only sign of a missing sub project.
        /// </summary>
        public SubProject(object SubProjectID)
        {
            string sql = SQLHelper.SQL_Select("*", "SUB_PROJECT_SEARCH_VIEW", "sub_project_id=@sub_project_id");
            SqlParameter[] parameters = new SqlParameter[1]{
                Utility.CreateParam("@sub_project_id", SqlDbType.Int, SubProjectID)
            };
            using (SqlDataReader reader = SQLHelper.ExecuteReader(sql, parameters))
            {                
                // HasRows is checked before a single Read, so at most one row is consumed.
                if (reader.HasRows)
                {
                    reader.Read();
                    this.SubProjectID = DB.ToInt32(reader["sub_project_id"]);
                    this.MainProjectId = DB.ToInt32(reader["fk_main_project_id"]);
                    this.CUContactID = DB.ToInt32(reader["fk_cu_contact_id"]);
                    this.ExpectedTime = DB.ToInt32(reader["expected_time"]);
                    this.SubProjectName = DB.ToString(reader["sub_project_name"]);
                    this.Description = DB.ToString(reader["description"]);
                    this.Status = DB.ToString(reader["status"]);
                    this.StartDate = DB.ToDateTime(reader["startdate"]);
                    this.EndDate = DB.ToDateTime(reader["enddate"]);

                    // The two default ids come from the columns default_profitability_type_id and
                    // default_servicetype_id, which Insert and Update also write.
                    this.Default_Verrechenbarkeit = DB.ToInt32(reader["default_profitability_type_id"]);
                    this.Default_Service = DB.ToInt32(reader["default_servicetype_id"]);
                }
                reader.Close();
            }
        }

        /// <summary>
        /// Builds one named parameter per column, sizing the string columns at 50 and 100, and
        /// passes them to Utility.InsertData for SUB_PROJECT, returning its result. Unlike Update,
        /// it sets the main project and the created stamp and user, not the modified ones.
        /// </summary>
        public static int Insert(object fk_main_project_id, object sub_project_name, object description, object fk_cu_contact_id, object startdate, object enddate, object expected_time, object createddate, object createduid,
            object verrechenbar, object servicetype)
        {
            List<SqlParameter> curParams = new List<SqlParameter>();
            curParams.Add(Utility.CreateParam("@sub_project_name", SqlDbType.VarChar, 50, sub_project_name));
            curParams.Add(Utility.CreateParam("@description", SqlDbType.VarChar, 100, description));
            curParams.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            curParams.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));
            curParams.Add(Utility.CreateParam("@startdate", SqlDbType.SmallDateTime, startdate));
            curParams.Add(Utility.CreateParam("@enddate", SqlDbType.SmallDateTime, enddate));
            curParams.Add(Utility.CreateParam("@expected_time", SqlDbType.Int, expected_time));
            curParams.Add(Utility.CreateParam("@created", SqlDbType.DateTime, createddate));
            curParams.Add(Utility.CreateParam("@created_uid", SqlDbType.Int, createduid));
            curParams.Add(Utility.CreateParam("@default_profitability_type_id", SqlDbType.Int, verrechenbar));
            curParams.Add(Utility.CreateParam("@default_servicetype_id", SqlDbType.Int, servicetype));
            return Utility.InsertData("SUB_PROJECT", curParams.ToArray());
        }
        //'Update Bereich
        public static int Update(object sub_project_id, object sub_project_name, object description, object fk_cu_contact_id, object startdate, object enddate, object expected_time, object modifieddate, object modifieduid,
            object verrechenbar, object servicetype)
        {
            // Sends the same columns as Insert except fk_main_project_id, so an update never moves
            // a sub project to another main project. It writes the modified stamp and user instead
            // of the created ones. sub_project_id goes to Utility.UpdateData separately to select
            // the row.
            List<SqlParameter> curParams = new List<SqlParameter>();
            curParams.Add(Utility.CreateParam("@sub_project_name", SqlDbType.VarChar, 50, sub_project_name));
            curParams.Add(Utility.CreateParam("@description", SqlDbType.VarChar, 100, description));
            curParams.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));
            curParams.Add(Utility.CreateParam("@startdate", SqlDbType.SmallDateTime, startdate));
            curParams.Add(Utility.CreateParam("@enddate", SqlDbType.SmallDateTime, enddate));
            curParams.Add(Utility.CreateParam("@expected_time", SqlDbType.Int, expected_time));
            curParams.Add(Utility.CreateParam("@modified", SqlDbType.DateTime, modifieddate));
            curParams.Add(Utility.CreateParam("@modified_uid", SqlDbType.Int, modifieduid));
            curParams.Add(Utility.CreateParam("@default_profitability_type_id", SqlDbType.Int, verrechenbar));
            curParams.Add(Utility.CreateParam("@default_servicetype_id", SqlDbType.Int, servicetype));
            return Utility.UpdateData("SUB_PROJECT", curParams.ToArray(), sub_project_id);
        }

        /// <summary>
        /// Lists every sub project of one main project, sorted by name, whatever its dates.
        /// </summary>
        public static void FillSubProjectDropDown(ref DropDownList DropDown, object IdentityValue)
        {
            int mainProjectId;
            // A null or non-numeric value leaves mainProjectId at 0 after TryParse, so the query
            // then asks for fk_main_project_id = 0. Only the parsed int, not the raw value, is
            // formatted into the SQL text.
            int.TryParse(Convert.ToString(IdentityValue), out mainProjectId);
            // The existing items are removed first so that repeated calls replace the list instead
            // of adding to it.
            DropDown.Items.Clear();
            Utility.FillDropDown(ref DropDown, String.Format(@"
                    SELECT sub_project_id, sub_project_name
                    FROM {0}
                    WHERE (fk_main_project_id = {1})
                    ORDER BY sub_project_name
                    ", "SUB_PROJECT", mainProjectId), 0);
        }

        /// <summary>
        /// Gives the same list as FillSubProjectDropDown, narrowed to sub projects whose window
        /// holds the session's report date under the rule IsActive uses.
        /// </summary>
        public static void FillActiveSubProjectDropDown(ref DropDownList DropDown, object IdentityValue)
        {
            int mainProjectId;
            int.TryParse(Convert.ToString(IdentityValue), out mainProjectId);
            DropDown.Items.Clear();
            // The session value is parsed and written into the SQL as a yyyy-MM-dd literal, which
            // drops the time of day. A missing session key throws in ToString before any query
            // runs.
            Utility.FillDropDown(ref DropDown, String.Format(@"
                    SELECT sub_project_id, sub_project_name
                    FROM {0}
                    WHERE (fk_main_project_id = {1}) 
                    and 
                    (    (startdate IS NULL and '{2}' <= enddate) OR (enddate IS NULL and '{2}' >= startdate) or (startdate IS NULL and enddate IS NULL)  OR ('{2}' >= startdate AND '{2}' <= enddate)) 
                    ORDER BY sub_project_name
                    ", "SUB_PROJECT", mainProjectId, DateTime.Parse(System.Web.HttpContext.Current.Session["reportStartDate"].ToString()).ToString("yyyy-MM-dd")), 0);
        }

        /// <summary>
        /// Returns the sub projects of a main project with two computed columns: lastreportdate,
        /// the latest start date among the sub project's reports, and IST, the summed duration of
        /// its reports whose state type id is below 2.
        /// </summary>
        public static DataSet GetSubprojectsForReporting(string projectid, bool limited)
        {
                                  
            string sql = "";
            // The limited form keeps only sub projects that have at least one report and takes the
            // top 7 by ascending lastreportdate, which are the ones reported on longest ago. It
            // then sorts those seven by name. For example, with ten reported sub projects, the
            // three most recently reported are left out.
            if (limited)
            {
                sql = @" select x.* from (
                         SELECT    top 7 SUB_PROJECT.*, (select max(startdate) from report where fk_sub_project_id=sub_project_id) as lastreportdate, (select sum(duration) from report where fk_sub_project_id=sub_project_id and fk_report_state_type_id<2) as IST
                         FROM      SUB_PROJECT 
                         where fk_main_project_id=@projectid and (select max(startdate) from report where fk_sub_project_id=sub_project_id) is not null
                         order by lastreportdate) as x
                         order by sub_project_name";
            }
            else
            {
                // The full form returns every sub project of the main project, with lastreportdate
                // and IST null where no matching report exists.
                sql = @" SELECT    SUB_PROJECT.*, (select max(startdate) from report where fk_sub_project_id=sub_project_id) as lastreportdate, (select sum(duration) from report where fk_sub_project_id=sub_project_id and fk_report_state_type_id<2) as IST
                         FROM      SUB_PROJECT 
                         where fk_main_project_id=@projectid 
                         order by sub_project_name";
            }

            SqlParameter[] parameters = new SqlParameter[1]{
                new SqlParameter("@projectid", SqlDbType.Int)
            };
            // As in IsActive, the string projectid is assigned to an Int parameter and converted
            // when the command runs.
            parameters[0].Value = projectid;

            return SQLHelper.ExecuteDataset(sql, parameters);
        }

        /// <summary>
        /// Takes the filter date from the caller instead of the session and passes it as a
        /// parameter, applying the same date window as IsActive.
        /// </summary>
        public static void FillSubProjectDropDown(ref DropDownList DropDown, object IdentityValue, object FilterDate)
        {
            DropDown.Items.Clear();
            List<SqlParameter> curParams = new List<SqlParameter>();
            string sqlWhereTemp = @"fk_main_project_id = @fk_main_project_id AND 
 (    (startdate IS NULL and @reportdate <= enddate) OR (enddate IS NULL and @reportdate >= startdate) or (startdate IS NULL and enddate IS NULL)  OR (@reportdate >= startdate AND @reportdate <= enddate)) 
";
            curParams.Add(Utility.CreateParam("@reportdate", SqlDbType.SmallDateTime, FilterDate));
            curParams.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, IdentityValue));


            string sql = SQLHelper.SQL_Select("sub_project_id, sub_project_name", "SUB_PROJECT", sqlWhereTemp, "sub_project_name");
            using (SqlDataReader reader = SQLHelper.ExecuteReader(sql, curParams.ToArray()))
            {
                // Binding happens only when rows exist; otherwise the list stays empty after the
                // Clear above. The first and second result columns, sub_project_id and
                // sub_project_name, become the value and text fields.
                if (reader.HasRows)
                {
                    // DataBind reads from the open reader, so it has to run inside the using
                    // block, before Close.
                    DropDown.DataSource = reader;
                    DropDown.DataValueField = reader.GetName(0);
                    DropDown.DataTextField = reader.GetName(1);
                    DropDown.DataBind();
                }
                reader.Close();
            }
        }

    }
}
