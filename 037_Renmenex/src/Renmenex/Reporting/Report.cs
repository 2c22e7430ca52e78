/*
 * Reads and writes work-time reports in the REPORT table and carries one report's values as a
 * serializable object. The string constructor loads a single report, joined with its company, main
 * project and hourly rate, into the private fields behind the properties. Static methods delete,
 * list, insert, update and move reports, fill web drop-down lists from lookup tables, and pick
 * default service and profitability values from a sub-project or its main project. All queries
 * pass their values as SqlParameter objects through the SQLHelper, Utility and DB helpers rather
 * than building them into the SQL text.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Data.Sql;
using System.Web;
using System.Web.Security;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Collections.Generic;

namespace Renmenex.Reporting
{
    [Serializable]
    public class Report
    {
        #region Properties

        private int mKundeID;
        private int mProjectID;
        private int mSubProjectID;
        private string mReportText;
        private int mServiceID;
        private int mProfitable;
        private DateTime mStartdate;
        private DateTime mEnddate;
        private DateTime mCreated;
        private int mCreatedUID;
        private int mSupportID;
        private int mReportStateID;
        private string mCompany;
        private string mProject;
        private double mRate;

        public string Project
        {
            get { return mProject; }
            set { mProject = value; }
        }

        public string Company
        {
            get { return mCompany; }
            set { mCompany = value; }
        }

        public int ReportStateID
        {
            get { return mReportStateID; }
            set { mReportStateID = value; }
        }
        
        public int SupportID
        {
            get { return mSupportID; }
            set { mSupportID = value; }
        }
        
        public int CreatedUID
        {
            get { return mCreatedUID; }
            set { mCreatedUID = value; }
        }
        
        public DateTime Created
        {
            get { return mCreated; }
            set { mCreated = value; }
        }
        
        public int Profitable
        {
            get { return mProfitable; }
            set { mProfitable = value; }
        }
        
        public int KundeID
        {
            get { return mKundeID; }
            set { mKundeID = value; }
        }

        public int ProjectID
        {
            get { return mProjectID; }
            set { mProjectID = value; }
        }

        public int SubProjectID
        {
            get { return mSubProjectID; }
            set { mSubProjectID = value; }
        }

        public string ReportText
        {
            get { return mReportText; }
            set { mReportText = value; }
        }

        public DateTime Startdate
        {
            get { return mStartdate; }
            set { mStartdate = value; }
        }

        public DateTime Enddate
        {
            get { return mEnddate; }
            set { mEnddate = value; }
        }

        public int ServiceID
        {
            get { return mServiceID; }
            set { mServiceID = value; }
        }

        public double Rate
        {
            get { return mRate; }
            set { mRate = value; }
        }
        
        #endregion
        
        #region Constructors and Destructors

        /// <summary>
        /// Loads the report whose report_id equals id. Every join is an inner join, so a report
        /// with no matching NL_CONTACT, MAIN_PROJECT or HOURLY_RATE row returns no row, and every
        /// field then keeps its type default. Only the first row is read.
        /// </summary>
        public Report(string id)
        {
            string sql = " SELECT     REPORT.fk_company_id, REPORT.fk_main_project_id, REPORT.fk_sub_project_id, REPORT.fk_service_type_id, REPORT.startdate, REPORT.enddate, \r\n                            REPORT.reporttext, REPORT.fk_report_state_type_id, REPORT.clearable, REPORT.fk_responsibility_typ_id, REPORT.reported_time, REPORT.stamp, \r\n                            REPORT.duration, REPORT.profitable, REPORT.fk_cu_contact_id, REPORT.username, REPORT.createuser, REPORT.createdate, REPORT.mutationuser,\r\n                            REPORT.mutationdate, REPORT.created, REPORT.modified, REPORT.created_uid, REPORT.modified_uid, NL_CONTACT.company, \r\n                            MAIN_PROJECT.project_name, HOURLY_RATE.rate\r\n                            FROM         HOURLY_RATE INNER JOIN\r\n                            REPORT INNER JOIN\r\n                            NL_CONTACT ON REPORT.fk_company_id = NL_CONTACT.contact_id INNER JOIN\r\n                            MAIN_PROJECT ON REPORT.fk_main_project_id = MAIN_PROJECT.main_project_id ON \r\n                            HOURLY_RATE.hourly_rate_id = REPORT.fk_service_type_id\r\n                            WHERE      (report_id = @id)";

            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@id", SqlDbType.Int);
            // The string id is assigned to an Int parameter, so it has to hold an integer value by
            // the time the query runs.
            param[0].Value = id;

            DataSet ds = SQLHelper.ExecuteDataset(sql, param);
            if (ds.Tables[0].Rows.Count > 0)
            {
                DataRow dr = ds.Tables[0].Rows[0];
                mKundeID = DB.ToInt32(dr["fk_company_id"]);
                mProjectID = DB.ToInt32(dr["fk_main_project_id"]);
                mSubProjectID = DB.ToInt32(dr["fk_sub_project_id"]);
                mReportText = DB.ToString(dr["reporttext"]);
                // fk_service_type_id is the column that joins to HOURLY_RATE.hourly_rate_id, and
                // mRate comes from that joined row.
                mServiceID = DB.ToInt32(dr["fk_service_type_id"]);
                mProfitable = DB.ToInt32(dr["profitable"]);
                mStartdate = DB.ToDateTime(dr["startdate"]);
                mEnddate = DB.ToDateTime(dr["enddate"]);
                mReportStateID = DB.ToInt32(dr["fk_report_state_type_id"]);
                mCompany = DB.ToString(dr["company"]);
                mProject = DB.ToString(dr["project_name"]);
                mRate = DB.ToDouble(dr["rate"]);
            }
        }
        #endregion

        #region Functions

        /// <summary>
        /// Returns the raw REPORT columns for one report_id. The created and created_uid columns
        /// are aliased to createddate and createduid, which match the parameter names of Insert.
        /// </summary>
        public DataSet GetReport(int id)
        {
            string sql = " SELECT     fk_cu_contact_id, username, startdate, enddate, fk_report_state_type_id,\r\n                                       reporttext, fk_company_id, fk_main_project_id, fk_sub_project_id, fk_service_type_id,\r\n                                       profitable, fk_support_id, created AS createddate, created_uid AS createduid\r\n                            FROM       Report \r\n                            WHERE      (report_id = @id)";
            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@id", SqlDbType.Int);
            param[0].Value = id;
            DataSet ds = SQLHelper.ExecuteDataset(sql, param);
            if (id != 0)
            {
                ds.Tables[0].Rows.Add(ds.Tables[0].NewRow());
            }
            return ds;
        }

        static public void DeleteReport(string id) 
        {
            string sqlStmnt = "delete from Report where report_id=@id";
            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@id", SqlDbType.Int);
            param[0].Value = id;
            SQLHelper.ExecuteNonQuery(sqlStmnt, param);
        }

        /// <summary>
        /// Lists one contact's reports whose startdate falls on the given day, ordered by enddate.
        /// Any report that is missing a matching service, rate, sub project, main project, company,
        /// profitability or state row is dropped by the inner joins.
        /// </summary>
        static public DataSet GetReports(string date, string contact)
        {
            string sqlStmnt = " SELECT     REPORT.fk_cu_contact_id, REPORT.username, REPORT.startdate, REPORT.enddate, REPORT.fk_report_state_type_id, REPORT.reporttext, \r\n                            REPORT.fk_company_id, REPORT.fk_main_project_id, REPORT.fk_sub_project_id, REPORT.fk_service_type_id, REPORT.profitable, \r\n                            REPORT.createuser, REPORT.modified, REPORT.created, REPORT.created_uid, REPORT.modified_uid, SUB_PROJECT.sub_project_name, \r\n                            MAIN_PROJECT.project_name, NL_CONTACT.company, SERVICE_TYPE.service_name, REPORT.report_id, REPORT.duration, \r\n                            REPORT_PROFITABILITY_TYPE.profitability_name, REPORT_STATE_TYPE.state_name\r\n                            FROM         SERVICE_TYPE INNER JOIN\r\n                            HOURLY_RATE ON SERVICE_TYPE.service_type_id = HOURLY_RATE.fk_service_type_id INNER JOIN\r\n                            REPORT INNER JOIN\r\n                            MAIN_PROJECT ON REPORT.fk_main_project_id = MAIN_PROJECT.main_project_id INNER JOIN\r\n                            SUB_PROJECT ON REPORT.fk_sub_project_id = SUB_PROJECT.sub_project_id INNER JOIN\r\n                            NL_CONTACT ON MAIN_PROJECT.fk_company_id = NL_CONTACT.contact_id ON \r\n                            HOURLY_RATE.hourly_rate_id = REPORT.fk_service_type_id INNER JOIN\r\n                            REPORT_PROFITABILITY_TYPE ON REPORT.profitable = REPORT_PROFITABILITY_TYPE.report_profitability_type_id INNER JOIN\r\n                            REPORT_STATE_TYPE ON REPORT.fk_report_state_type_id = REPORT_STATE_TYPE.report_state_type_id\r\n                            WHERE     (report.fk_cu_contact_id = @contactid) AND (report.startdate between CONVERT(DATETIME, @date, 104) and CONVERT(DATETIME, @datebis, 104)) order by report.enddate";

            SqlParameter[] param = new SqlParameter[3];
            param[0] = new SqlParameter("@contactid", SqlDbType.Int);
            param[0].Value = contact;
            // CONVERT style 104 reads dd.mm.yyyy, so date must be in that form. The two bounds
            // cover the whole day: a date d becomes "d 00:00:00" to "d 23:59:59", and BETWEEN
            // includes both ends.
            param[1] = new SqlParameter("@date", date + " 00:00:00");
			param[2] = new SqlParameter("@datebis", date + " 23:59:59");

			return SQLHelper.ExecuteDataset(sqlStmnt, param);
        }

        /// <summary>
        /// Builds one typed parameter per REPORT column and returns whatever Utility.InsertData
        /// returns for the new row.
        /// </summary>
        static public int Insert(
            object fk_cu_contact_id,
            object startdate,
            object enddate,
            object fk_report_state_type_id,
            object reporttext,
            object fk_company_id,
            object fk_main_project_id,
            object fk_sub_project_id,
            object fk_service_type_id,
            object profitable,
            object createddate,
            object createduid)
        {
            List<SqlParameter> sqlParams = new List<SqlParameter>();
            sqlParams.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));
            sqlParams.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, startdate));
            sqlParams.Add(Utility.CreateParam("@enddate", SqlDbType.DateTime, enddate));
            sqlParams.Add(Utility.CreateParam("@fk_report_state_type_id", SqlDbType.Int, fk_report_state_type_id));
            // reporttext is declared as NVarChar with size 255. Insert and Update both use this
            // size.
            sqlParams.Add(Utility.CreateParam("@reporttext", SqlDbType.NVarChar, 255, reporttext));
            sqlParams.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            sqlParams.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            sqlParams.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, fk_sub_project_id));
            sqlParams.Add(Utility.CreateParam("@fk_service_type_id", SqlDbType.Int, fk_service_type_id));
            sqlParams.Add(Utility.CreateParam("@profitable", SqlDbType.Int, profitable));
            sqlParams.Add(Utility.CreateParam("@created", SqlDbType.DateTime, createddate));
            sqlParams.Add(Utility.CreateParam("@created_uid", SqlDbType.Int, createduid));

            return Utility.InsertData("REPORT", sqlParams.ToArray());
        }

        /// <summary>
        /// Writes the same columns as Insert for the row report_id, but stamps modified and
        /// modified_uid in place of the creation fields. It returns report_id converted to int
        /// rather than a result from the update.
        /// </summary>
        static public int Update(
            object report_id,
            object fk_cu_contact_id,
            object startdate,
            object enddate,
            object fk_report_state_type_id,
            object reporttext,
            object fk_company_id,
            object fk_main_project_id,
            object fk_sub_project_id,
            object fk_service_type_id,
            object profitable,
            object modifieddate,
            object modifieduid)
        {
            List<SqlParameter> sqlParams = new List<SqlParameter>();
            sqlParams.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));
            sqlParams.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, startdate));
            sqlParams.Add(Utility.CreateParam("@enddate", SqlDbType.DateTime, enddate));
            sqlParams.Add(Utility.CreateParam("@fk_report_state_type_id", SqlDbType.Int, fk_report_state_type_id));
            sqlParams.Add(Utility.CreateParam("@reporttext", SqlDbType.NVarChar, 255, reporttext));
            sqlParams.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            sqlParams.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            sqlParams.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, fk_sub_project_id));
            sqlParams.Add(Utility.CreateParam("@fk_service_type_id", SqlDbType.Int, fk_service_type_id));
            sqlParams.Add(Utility.CreateParam("@profitable", SqlDbType.Int, profitable));
            sqlParams.Add(Utility.CreateParam("@modified", SqlDbType.DateTime, modifieddate));
            sqlParams.Add(Utility.CreateParam("@modified_uid", SqlDbType.Int, modifieduid));

            Utility.UpdateData("REPORT", sqlParams.ToArray(),report_id);
            return DB.ToInt32(report_id);
        }

        /// <summary>
        /// Changes only the contact and the start and end times of a report, so every other column
        /// keeps its stored value.
        /// </summary>
        static public int MoveReport(object report_id, object fk_cu_contact_id, object startdate, object enddate)
        {
            List<SqlParameter> sqlParams = new List<SqlParameter>();
            sqlParams.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));
            sqlParams.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, startdate));
            sqlParams.Add(Utility.CreateParam("@enddate", SqlDbType.DateTime, enddate));
            Utility.UpdateData("REPORT", sqlParams.ToArray(), report_id);
            return DB.ToInt32(report_id);
        }

        /// <summary>
        /// Update/save reports from support module
        /// </summary>
        static public int UpdateReportsFromSupport(object SupportID, SqlParameter[] param)
        {
            if (SupportID != null)
            {
                List<string> paramList = new List<string>();

                foreach (SqlParameter p in param)
                    paramList.Add(p.ParameterName.Substring(1));

                string sqlStmnt = SQLHelper.SQL_Update("REPORT", paramList.ToArray(), "fk_support_id=@where_support_id");

                List<SqlParameter> allParams = new List<SqlParameter>(param);
                // The "where_" prefix keeps the filter value separate from any caller parameter
                // named @fk_support_id that updates that column.
                allParams.Add(new SqlParameter("@where_support_id", SupportID));

                return SQLHelper.ExecuteNonQuery(sqlStmnt, allParams.ToArray());
            }
            return 0;
        }

        static public void FillReportProfitabilityDropDown(ref DropDownList DropDown)
        {
            Utility.FillDropDown(ref DropDown, string.Format(@"
                    SELECT report_profitability_type_id, profitability_name
                    FROM {0} 
                    ORDER BY report_profitability_type_id
                    ", "REPORT_PROFITABILITY_TYPE"));
        }

        /// <summary>
        /// With onlyreporting set, only states with reporting=1 are listed. Otherwise every state
        /// is listed in id order.
        /// </summary>
        static public void FillReportStatusDropDown(ref DropDownList DropDown, bool onlyreporting)
        {
            string extra = "";
            if (onlyreporting)
            { 
                extra=" where reporting=1 ";
            }

            Utility.FillDropDown(ref DropDown, string.Format(@"
                    SELECT report_state_type_id, state_name
                    FROM {0} " + extra + @" 
                    ORDER BY report_state_type_id
                 ", "REPORT_STATE_TYPE"));
        }

        /// <summary>
        /// Returns the end time of the contact's report with the latest startdate on the same
        /// calendar day as start_date. If there is none, it returns the current time.
        /// </summary>
        static public string GetLatestReportTime(object start_date, object cu_contact_id)
        {
            List<SqlParameter> sqlParams = new List<SqlParameter>();
            string sqlStmnt = String.Empty;
            string end_time = String.Empty;

            // DATEDIFF(day, ...) = 0 matches any enddate on the same day as @startdate, whatever
            // its time of day. TOP(1) with startdate DESC keeps the report that starts last.
            sqlStmnt = SQLHelper.SQL_Select("TOP(1)enddate", "REPORT", "(DATEDIFF(day, @startdate, enddate) = 0) AND (fk_cu_contact_id = @fk_cu_contact_id) ", "startdate DESC");
            sqlParams.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, start_date));
            sqlParams.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, cu_contact_id));

            SqlDataReader dr = SQLHelper.GetSingleResult(sqlStmnt, sqlParams.ToArray());
            if (dr.HasRows)
            {
                dr.Read();
                DateTime ende = DB.ToDateTime(dr["enddate"]);
                // The time is passed as minutes since midnight. For example, an end of 14:30 gives
                // 14*60+30 = 870.
                end_time = DB.ConvertIntToTime((ende.Hour * 60 + ende.Minute));
                
            }
            else
            {
                DateTime beginn = System.DateTime.Now;
                end_time = DB.ConvertIntToTime((beginn.Hour * 60 + beginn.Minute));
            }
            // The reader is closed on both paths, because it is not wrapped in a using block.
            dr.Close();

            return end_time;
        }

        /// <summary>
        /// Picks the default service type: the sub-project's default when it is greater than -1,
        /// otherwise the main project's. For example, sub 3 and main 5 give 3, and sub -1 and main
        /// 5 give 5. If no main project row exists, the result is -1.
        /// </summary>
        static public int GetDefaultService(int project, int subproject)
        {
            // The sub-project value comes from a scalar subquery, so a missing sub project still
            // yields the main project row, with subprojectdefault as NULL.
            string sql = " SELECT     default_servicetype_id AS projectdefault,\r\n                            (SELECT     default_servicetype_id\r\n                            FROM          SUB_PROJECT\r\n                            WHERE      (sub_project_id = @subproject)) AS subprojectdefault\r\n                            FROM         MAIN_PROJECT\r\n                            WHERE     (main_project_id = @project)";

            SqlParameter[] param = new SqlParameter[2];
            param[0] = new SqlParameter("@project", SqlDbType.Int);
            param[0].Value = project;
            param[1] = new SqlParameter("@subproject", SqlDbType.Int);
            param[1].Value = subproject;

            using (SqlDataReader dr = SQLHelper.GetSingleResult(sql,param))
            {
                if (dr.Read())
                {
                    int sub = DB.ToInt32(dr["subprojectdefault"],-1);
                    int main = DB.ToInt32(dr["projectdefault"], -1);
                    if (sub > -1)
                        return sub;

                    return main;
                }

                return -1;
            }
            
        }

        /// <summary>
        /// Same rule as GetDefaultService, applied to default_profitability_type_id: the
        /// sub-project's default is chosen when it is greater than -1, otherwise the main
        /// project's, and -1 is returned when no main project row is found.
        /// </summary>
        static public int GetDefaultProfitability(int project, int subproject)
        {

            string sql = " SELECT     default_profitability_type_id AS projectdefault,\r\n                            (SELECT     default_profitability_type_id\r\n                            FROM          SUB_PROJECT\r\n                            WHERE      (sub_project_id = @subproject)) AS subprojectdefault\r\n                            FROM         MAIN_PROJECT\r\n                            WHERE     (main_project_id = @project)";

            SqlParameter[] param = new SqlParameter[2];
            param[0] = new SqlParameter("@project", SqlDbType.Int);
            param[0].Value = project;
            param[1] = new SqlParameter("@subproject", SqlDbType.Int);
            param[1].Value = subproject;

            using (SqlDataReader dr = SQLHelper.GetSingleResult(sql,param))
            {
                if (dr.Read())
                {
                    int sub = DB.ToInt32(dr["subprojectdefault"],-1);
                    int main = DB.ToInt32(dr["projectdefault"], -1);
                    if (sub > -1)
                        return sub;

                    return main;
                }

                return -1;
            }

        }

        #endregion

    }

}
