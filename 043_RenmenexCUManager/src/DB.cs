/*
 * Builds SQL command text by string formatting and runs it through ADO.NET SqlClient, then fills
 * in-memory lists of support tickets, reports and sub-projects from the results. SQLHelper's
 * builders return text only. Its ExecuteReader overloads open a connection and return a reader
 * that closes that connection when the caller closes or disposes it. The list classes derive from
 * List<T>, clear themselves on each Load, read rows through SQLHelper with DB.RenmenexComConStr
 * and copy the columns into plain property classes such as Support and Support_Report. Lookups
 * like GetSupportByID search only what the last Load put in the list.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Data;
using System.Web.Configuration;
using System.Collections.Generic;


namespace Renmenex.CUManager
{
    /// <summary>
    /// Static helpers with no shared state. The builders only concatenate their arguments into SQL
    /// text, so callers must pass literals that are already quoted and identifiers that are already
    /// valid.
    /// </summary>
    public class SQLHelper
    {
        /// <summary>
        /// Example: SQL_Select("id, name", "dbo.T") gives "SELECT id, name FROM dbo.T".
        /// </summary>
        public static string SQL_Select(string fields, string tablename)
        {
            return String.Format("SELECT {0} FROM {1}", fields, tablename);
        }

        /// <summary>
        /// The where clause is wrapped in parentheses with no space after WHERE, e.g. ("*", "T", "a
        /// = 1") gives "SELECT * FROM T WHERE(a = 1)".
        /// </summary>
        public static string SQL_Select(string fields, string tablename, string whereclause)
        {
            return String.Format("SELECT {0} FROM {1} WHERE({2})", fields, tablename, whereclause);
        }

        /// <summary>
        /// Appends the order clause as given, e.g. ("*", "T", "a = 1", "b DESC") gives "SELECT *
        /// FROM T WHERE (a = 1) ORDER BY b DESC".
        /// </summary>
        public static string SQL_Select(string fields, string tablename, string whereclause, string orderbyclause)
        {
            // The array is passed as String.Format's params argument, so its order must match
            // placeholders {0} to {3}.
            string[] args = { fields, tablename, whereclause, orderbyclause };
            return String.Format("SELECT {0} FROM {1} WHERE ({2}) ORDER BY {3}", args);
        }

        /// <summary>
        /// Joins fields and values separately with ", " and puts them into the statement verbatim.
        /// The two arrays are not checked for equal length, and empty arrays give empty
        /// parentheses. Example: ("T", {"a","b"}, {"1","'x'"}) gives "INSERT INTO T (a, b)
        /// VALUES(1, 'x')".
        /// </summary>
        public static string SQL_Insert(string tablename, string[] fields, string[] values)
        {
            string sql = "INSERT INTO {0} ({1}) VALUES({2})";
            string fieldList = "";
            string valueList = "";

            for(int i = 0; i < fields.Length; i++)
            {
                // The separator follows every element except the last, so no trailing comma
                // remains.
                if (i < fields.Length - 1)
                {
                    fieldList += fields[i] + ", ";
                }
                else
                {
                    fieldList += fields[i];
                }
            }

            for(int j = 0; j < values.Length; j++)
            {
                if (j < values.Length - 1)
                {
                    valueList += values[j] + ", ";
                }
                else
                {
                    valueList += values[j];
                }
            }

            return String.Format(sql, tablename, fieldList, valueList);
        }

        /// <summary>
        /// Pairs fields[i] with values[i]. values needs at least as many entries as fields or the
        /// indexing throws, and any extra values are ignored. Example: ("T", {"a","b"}, {"1","2"},
        /// "id = 5") gives "UPDATE T SET a = 1, b = 2 WHERE id = 5", with the where clause not
        /// parenthesised.
        /// </summary>
        public static string SQL_Update(string tablename, string[] fields, string[] values, string whereclause)
        {
            string sql = "UPDATE {0} SET {1} WHERE {2}";
            string assignments = "";
            for (int i = 0; i < fields.Length; i++)
            {
                if (i < fields.Length - 1)
                {
                    assignments += fields[i] + " = " + values[i] + ", ";
                }
                else
                {
                    assignments += fields[i] + " = " + values[i];
                }
            }

            return String.Format(sql, tablename, assignments, whereclause);
        }

        /// <summary>
        /// Takes a ready-made SET list. Unlike the array overload, it wraps the where clause in
        /// parentheses.
        /// </summary>
        public static string SQL_Update(string tablename, string setclause, string whereclause)
        {
            return String.Format("UPDATE {0} SET {1} WHERE ({2})", tablename, setclause, whereclause);
        }

        /// <summary>
        /// The format requires a where clause, which is inserted as given without parentheses.
        /// </summary>
        public static string SQL_Delete(string tablename, string whereclause)
        {
            string sql = "DELETE FROM {0} WHERE {1}";
            return String.Format(sql, tablename, whereclause);
        }

        /// <summary>
        /// Uses DB.CUStatsConStr. The connection is opened here and left open;
        /// CommandBehavior.CloseConnection ties its lifetime to the returned reader, so the caller
        /// must close or dispose the reader to release it.
        /// </summary>
        public static SqlDataReader ExecuteReader(string SQL)
        {
            SqlConnection con;

            con = new SqlConnection(DB.CUStatsConStr);

            con.Open();

            SqlCommand cmd = new SqlCommand(SQL, con);

            cmd.CommandType = CommandType.Text;

            return cmd.ExecuteReader(CommandBehavior.CloseConnection);
        }

        /// <summary>
        /// Same as the one-argument overload, but against the given connection string.
        /// </summary>
        public static SqlDataReader ExecuteReader(string ConStr, string SQL)
        {
            SqlConnection con;

            con = new SqlConnection(ConStr);

            con.Open();

            SqlCommand cmd = new SqlCommand(SQL, con);

            cmd.CommandType = CommandType.Text;

            return cmd.ExecuteReader(CommandBehavior.CloseConnection);
        }

        /// <summary>
        /// Binds the supplied parameters before executing. An SqlParameter already held by one
        /// command's collection cannot be added to another, so build fresh parameters for each
        /// call.
        /// </summary>
        public static SqlDataReader ExecuteReader(string SQL, SqlParameter[] param)
        {
            SqlConnection con;

            con = new SqlConnection(DB.CUStatsConStr);

            con.Open();

            SqlCommand cmd = new SqlCommand(SQL, con);

            cmd.CommandType = CommandType.Text;

            cmd.Parameters.AddRange(param);

            return cmd.ExecuteReader(CommandBehavior.CloseConnection);
        }

        /// <summary>
        /// Combines an explicit connection string with bound parameters; most of the list loaders
        /// below use this overload.
        /// </summary>
        public static SqlDataReader ExecuteReader(string Constr, string SQL, SqlParameter[] param)
        {
            SqlConnection con;

            con = new SqlConnection(Constr);

            con.Open();

            SqlCommand cmd = new SqlCommand(SQL, con);

            cmd.CommandType = CommandType.Text;

            cmd.Parameters.AddRange(param);

            return cmd.ExecuteReader(CommandBehavior.CloseConnection);
        }


        /// <summary>
        /// Unlike the reader overloads, this method owns its connection completely. The finally
        /// block closes it whether or not execution throws, and the result is the affected-row
        /// count from ExecuteNonQuery.
        /// </summary>
        public static int ExecuteNonQuery(string Constr, string SQL, SqlParameter[] param)
        {
            SqlConnection con;

            con = new SqlConnection(Constr);

            // Open sits outside the try, so a failed open propagates without reaching Close.
            con.Open();

            try
            {
                SqlCommand cmd = new SqlCommand(SQL, con);

                cmd.Parameters.AddRange(param);

                cmd.CommandType = CommandType.Text;

                return cmd.ExecuteNonQuery();
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Runs a stored procedure by name on DB.CUStatsConStr and returns the affected-row count.
        /// </summary>
        public static int RunStoredProcedure(string StoredProcedure, SqlParameter[] param)
        {
            int rows;
            SqlConnection con;

            con = new SqlConnection(DB.CUStatsConStr);

            con.Open();

            SqlCommand cmd = new SqlCommand(StoredProcedure, con);

            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.AddRange(param);

            // Any exception during execution is caught and reported as 0 rows, so a return of 0
            // covers both a failure and a call that touched nothing. Exceptions from Open or
            // AddRange still propagate.
            try
            {
                rows = cmd.ExecuteNonQuery();
            }
            catch
            {
                rows = 0;
            }
            finally
            {
                con.Close();
            }

            return rows;
        }

        /// <summary>
        /// A null or empty connection string falls back to DB.CUStatsConStr. Returns the metadata
        /// table from GetSchemaTable, with one row per result column, rather than the data rows.
        /// </summary>
        public static DataTable GetTableSchema(string Constr, string SQL, SqlParameter[] param)
        {
            SqlConnection con;

            con = new SqlConnection(string.IsNullOrEmpty(Constr) ? DB.CUStatsConStr : Constr);

            con.Open();
            
            SqlCommand cmd = new SqlCommand(SQL, con);
            cmd.Parameters.AddRange(param);

            SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection);

            DataTable tableschema = reader.GetSchemaTable();

            // Because of CloseConnection, closing the reader also closes the connection; the
            // returned schema table stays usable afterwards.
            reader.Close();            

            return tableschema;
        }

        public static object[] GetData(string Constr, string SQL, SqlParameter[] param, string[] fields)
        {
            object[] data = new object[fields.Length];


            return data;
        }
    }

    /// <summary>
    /// Plain get/set holder for a language's id, name and active flag.
    /// </summary>
    public class Language
    {
        private int mLanguageID;
        public int LanguageID
        {
            get { return mLanguageID; }
            set { mLanguageID = value; }
        }

        private string mName;
        public string Name
        {
            get { return mName; }
            set { mName = value; }
        }

        private bool mActive;
        public bool Active
        {
            get { return mActive; }
            set { mActive = value; }
        }
    }

    /// <summary>
    /// A list of Support_Report items that Load fills from the REPORT table for one support ticket.
    /// </summary>
    public class Support_Reports : List<Support_Report>
    {
      
        /// <summary>
        /// Clears first, so repeated calls never duplicate entries. The LEFT OUTER JOINs keep
        /// reports that have no matching service type or responsibility; for those, the joined name
        /// columns come back as DBNull and pass through DB.ToString.
        /// </summary>
        public void Load(int SupportID)
        {
            Clear();

            string SQL = @"
SELECT     dbo.REPORT.report_id, dbo.REPORT.fk_main_project_id, dbo.REPORT.fk_sub_project_id, dbo.REPORT.fk_service_type_id, dbo.REPORT.fk_support_id, 
                      dbo.REPORT.startdate, dbo.REPORT.enddate, dbo.REPORT.reporttext, dbo.REPORT.fk_report_state_type_id, dbo.REPORT.clearable, dbo.REPORT.reported_time, 
                      dbo.REPORT.fk_responsibility_typ_id, dbo.RESPONSIBILITY_TYP.name AS responsibility_name, dbo.SERVICE_TYPE.service_name
FROM         dbo.REPORT LEFT OUTER JOIN
                      dbo.SERVICE_TYPE ON dbo.REPORT.fk_service_type_id = dbo.SERVICE_TYPE.service_type_id LEFT OUTER JOIN
                      dbo.RESPONSIBILITY_TYP ON dbo.REPORT.fk_responsibility_typ_id = dbo.RESPONSIBILITY_TYP.responsibility_typ_id
WHERE     (dbo.REPORT.fk_support_id = @fk_support_id)";

            // The support id is bound as an int parameter rather than formatted into the SQL text.
            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@fk_support_id", SqlDbType.Int);
            param[0].Value = SupportID;

            using (SqlDataReader reader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQL, param))
            {
                while (reader.Read())
                {
                    Support_Report report = new Support_Report();
                    report.ReportID = DB.ToInt32(reader["report_id"]);
                    report.MainProjectID = DB.ToInt32(reader["fk_main_project_id"]);
                    report.SubProjectID = DB.ToInt32(reader["fk_sub_project_id"]);
                    report.ServiceTypeID = DB.ToInt32(reader["fk_service_type_id"]);
                    report.SupportID = DB.ToInt32(reader["fk_support_id"]);
                    report.StartDate = DB.ToString(reader["startdate"]);
                    report.EndDate = DB.ToString(reader["enddate"]);
                    report.ReportText = DB.ToString(reader["reporttext"]);
                    report.ReportStateTypeID = DB.ToInt32(reader["fk_report_state_type_id"]);
                    report.Clearable = DB.ToBoolean(reader["clearable"]);
                    report.ResponsibilityTypeID = DB.ToInt32(reader["fk_responsibility_typ_id"]);
                    report.ReportedTime = DB.ToInt32(reader["reported_time"]);
                    report.ResponsibilityName = DB.ToString(reader["responsibility_name"]);
                    report.ServiceName = DB.ToString(reader["service_name"]);
                    // startdate is read three times: as text for StartDate, and again as a short
                    // date and a short time. Both short formats follow the current culture.
                    report.DateCreated = DB.ToDateTime(reader["startdate"]).ToShortDateString();
                    report.StartTime = DB.ToDateTime(reader["startdate"]).ToShortTimeString();
                    report.EndTime = DB.ToDateTime(reader["enddate"]).ToShortTimeString();
                    Add(report);
                }
                reader.Close();
            }
        }
    }

    /// <summary>
    /// Carries a contact's ids, role, language choices, status and credentials as plain get/set
    /// members without any checks.
    /// </summary>
    public class CU_Contact
    {
        private int mContactID;
        private int mRoleID;
        private int mUILanguageID;
        private int mContentLanguageID;
        private int mStatus;
        private string mUsername;
        private string mPassword;
        private string mRoleName;
        private string mUILanguageName;
        private string mContentLanguageName;

        public string Username
        {
            get { return mUsername; }
            set { mUsername = value; }
        }

        public string RoleName
        {
            get { return mRoleName; }
            set { mRoleName = value; }
        }

        public string UILanguageName
        {
            get { return mUILanguageName; }
            set { mUILanguageName = value; }
        }

        public string ContentLanguageName
        {
            get { return mContentLanguageName; }
            set { mContentLanguageName = value; }
        }
        
        public string Password
        {
            get { return mPassword; }
            set { mPassword = value; }
        }

        public int ContactID
        {
            get { return mContactID; }
            set { mContactID = value; }
        }

        public int RoleID
        {
            get { return mRoleID; }
            set { mRoleID = value; }
        }

        public int UILanguageID
        {
            get { return mUILanguageID; }
            set { mUILanguageID = value; }
        }

        public int ContentLanguageID
        {
            get { return mContentLanguageID; }
            set { mContentLanguageID = value; }
        }

        public int Status
        {
            get { return mStatus; }
            set { mStatus = value; }
        }

        
    }

    /// <summary>
    /// Holder for a status id, its text and its creation time.
    /// </summary>
    public class Support_Status
    {
        private int mStatusID;
        private string mStatus;
        private DateTime mDateCreated;

        public int StatusID
        {
            get { return mStatusID; }
            set { mStatusID = value; }
        }

        public string Status
        {
            get { return mStatus; }
            set { mStatus = value; }
        }

        public DateTime DateCreated
        {
            get { return mDateCreated; }
            set { mDateCreated = value; }
        }
    }

    /// <summary>
    /// A list of Support tickets; lookups see only what the last Load left in it.
    /// </summary>
    public class Supports : List<Support>
    {
        /// <summary>
        /// Linear scan that returns the first ticket with a matching id, or null if no loaded
        /// ticket has it.
        /// </summary>
        public Support GetSupportByID(int SupportID)
        {            
            foreach (Support support in this)
            {
                if (support.SupportID == SupportID)
                {
                    return support;
                }
            }

            return null;
        }

        /// <summary>
        /// Appends a caller-supplied WHERE body and ORDER BY body to a fixed join, as raw text
        /// through {0} and {1}. param is bound only when SearchExpression is non-blank. Both
        /// strings must be non-null because Trim is called on them.
        /// </summary>
        public void Load(string SearchExpression, string SortExpression, SqlParameter[] param)
        {
            Clear();

            string SQL = @"
SELECT     TOP (100) PERCENT dbo.SUPPORT.support_id, dbo.SUPPORT.fk_area_id, dbo.SUPPORT.fk_status_id, dbo.SUPPORT.created, dbo.SUPPORT.title, dbo.SUPPORT.text, 
           dbo.SUPPORT.solution, dbo.SUPPORT.fk_company_id, dbo.SUPPORT.fk_main_project_id, dbo.SUPPORT.fk_subproject_id, dbo.SUPPORT.deleted,
           dbo.NL_CONTACT.company, dbo.SUPPORT_AREA.label, dbo.SUPPORT_STATUS.status, dbo.SUPPORT.ended
FROM       dbo.SUPPORT LEFT OUTER JOIN
           dbo.SUB_PROJECT ON dbo.SUPPORT.fk_subproject_id = dbo.SUB_PROJECT.sub_project_id LEFT OUTER JOIN
           dbo.MAIN_PROJECT ON dbo.SUPPORT.fk_main_project_id = dbo.MAIN_PROJECT.main_project_id LEFT OUTER JOIN
           dbo.SUPPORT_AREA ON dbo.SUPPORT.fk_area_id = dbo.SUPPORT_AREA.area_id LEFT OUTER JOIN
           dbo.SUPPORT_STATUS ON dbo.SUPPORT.fk_status_id = dbo.SUPPORT_STATUS.status_id LEFT OUTER JOIN
           dbo.NL_CONTACT ON dbo.SUPPORT.fk_company_id = dbo.NL_CONTACT.contact_id
{0}
{1}";

            // A blank sort falls back to creation order. Otherwise the caller's text follows
            // "ORDER BY ", e.g. "dbo.SUPPORT.title DESC".
            if (SortExpression.Trim().Length == 0)
            {
                SortExpression = "ORDER BY dbo.SUPPORT.created";
            }
            else
            {
                SortExpression = "ORDER BY " + SortExpression;
            }

            SqlDataReader reader;

            // With a blank search, the parameterless overload runs and param is ignored.
            if (SearchExpression.Trim().Length == 0)
            {
                SQL = string.Format(SQL, "", SortExpression);
                reader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQL);
            }
            else
            {
                // Example: "dbo.SUPPORT.fk_status_id = @status" with a matching @status parameter
                // yields "... WHERE dbo.SUPPORT.fk_status_id = @status" followed by "ORDER BY
                // dbo.SUPPORT.created".
                SQL = string.Format(SQL, " WHERE " + SearchExpression, SortExpression);
                reader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQL, param);
            }

            // Disposing the reader also closes its connection through CloseConnection.
            using (reader)
            {
                while (reader.Read())
                {
                    Support support = new Support();
                    support.SupportID = DB.ToInt32(reader["support_id"]);
                    support.AreaID = DB.ToInt32(reader["fk_area_id"]);
                    support.StatusID = DB.ToInt32(reader["fk_status_id"]);
                    // created and ended pass through DB.ToString, DB.ToDateTime and DB.ToString
                    // again before being stored as text.
                    support.DateCreated = DB.ToString(DB.ToDateTime(DB.ToString(reader["created"])));
                    support.DateEnded = DB.ToString(DB.ToDateTime(DB.ToString(reader["ended"])));
                    support.Title = DB.ToString(reader["title"]);
                    support.Text = DB.ToString(reader["text"]);
                    support.Solution = DB.ToString(reader["solution"]);
                    support.CompanyID = DB.ToInt32(reader["fk_company_id"]);
                    support.MainProjectID = DB.ToInt32(reader["fk_main_project_id"]);
                    support.SubProjectID = DB.ToInt32(reader["fk_subproject_id"]);
                    support.Status = DB.ToString(reader["status"]);
                    support.AreaLabel = DB.ToString(reader["label"]);
                    support.CompanyName = DB.ToString(reader["company"]);
                    Add(support);
                }
                reader.Close();
            }
        }
    }

    /// <summary>
    /// A list of the sub-projects of one main project, headed by a placeholder entry.
    /// </summary>
    public class Support_SubProjects : List<Support_Project>
    {
        public void Load(int MainProjectID)
        {
            Clear();

            string SQL = "SELECT sub_project_id, sub_project_name FROM dbo.SUB_PROJECT WHERE fk_main_project_id = @projectid";
            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@projectid", SqlDbType.Int);
            param[0].Value = MainProjectID;

            using (SqlDataReader reader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQL, param))
            {
                // The placeholder with ProjectID -1 and no name is added before any row. After
                // Load, Count is the number of sub-projects plus one, and index 0 never holds a
                // real project.
                Support_Project blankProject = new Support_Project();
                blankProject.ProjectID = -1;
                Add(blankProject);
                
                while (reader.Read())
                {
                    Support_Project project = new Support_Project();
                    project.ProjectID = DB.ToInt32(reader["sub_project_id"]);
                    project.ProjectName = DB.ToString(reader["sub_project_name"]);
                    Add(project);
                }

                reader.Close();
            }
        }
    }
    
    /// <summary>
    /// Flat holder for one support ticket row, including the joined status text, area label and
    /// company name; its dates are kept as strings.
    /// </summary>
    public class Support
    {
        private int mSupportID;
        private int mAreaID;
        private int mStatusID;
        private int mCompanyID;
        private int mMainProjectID;
        private int mSubProjectID;
        private string mTitle;
        private string mText;
        private string mSolution;
        private string mDateCreated;
        private string mDateEnded;
        private string mStatus;
        private string mAreaLabel;
        private string mCompanyName;

        public int SupportID
        {
            get { return mSupportID; }
            set { mSupportID = value; }
        }

        public int AreaID
        {
            get { return mAreaID; }
            set { mAreaID = value; }
        }

        public int StatusID
        {
            get { return mStatusID; }
            set { mStatusID = value; }
        }

        public int CompanyID
        {
            get { return mCompanyID; }
            set { mCompanyID = value; }
        }

        public int MainProjectID
        {
            get { return mMainProjectID; }
            set { mMainProjectID = value; }
        }

        public int SubProjectID
        {
            get { return mSubProjectID; }
            set { mSubProjectID = value; }
        }

        public string Title
        {
            get { return mTitle; }
            set { mTitle = value; }
        }

        public string Text
        {
            get { return mText; }
            set { mText = value; }
        }

        public string Solution
        {
            get { return mSolution; }
            set { mSolution = value; }
        }

        public string DateCreated
        {
            get { return mDateCreated; }
            set { mDateCreated = value; }
        }

        public string DateEnded
        {
            get { return mDateEnded; }
            set { mDateEnded = value; }
        }

        public string Status
        {
            get { return mStatus; }
            set { mStatus = value; }
        }

        public string AreaLabel
        {
            get { return mAreaLabel; }
            set { mAreaLabel = value; }
        }

        public string CompanyName
        {
            get { return mCompanyName; }
            set { mCompanyName = value; }
        }

    }
}
