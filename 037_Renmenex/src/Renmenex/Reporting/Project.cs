/*
 * Loads, searches and saves main projects for reporting, and loads the full list of CU contacts. A
 * Project instance is filled once by its ID constructor from one row of PROJECT_SEARCH_VIEW and
 * then serves as a serializable holder of values. Every other member is static and works directly
 * on the database: it returns DataSets, fills drop-down lists, or passes parameter lists to the
 * generic insert and update helpers. Queries that take their values as text pass them through
 * EscapeSql and string.Format, while IsActive, GetSollIst, Insert and Update bind SqlParameters.
 * IsActive reads the report date from the current web session, so it only works during a live HTTP
 * request.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Data;
using System.Data.SqlClient;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;

namespace Renmenex.Reporting
{
    [Serializable]
    public class Project
    {
        /// <summary>
        /// Backing fields for the properties below. When the ID constructor finds no row, the
        /// integers stay 0, the strings stay null and the dates stay DateTime.MinValue.
        /// </summary>
        private int mMainProjectID;
        private int mCUContactID;
        private int mCompanyID;
        private int mContactID;
        private string mProjectName;
        private string mProjectStatus;
        private string mProjectDescription;
        private string mCompanyName;
        private string mCompanyAddress;
        private string mCompanyPLZ;
        private string mCompanyOrt;
        private string mContactName;
        private string mContactPhone;
        private string mContactEmail;
        private DateTime mStartDate;
        private DateTime mEndDate;
        private DateTime mCreated;
        private DateTime mModified;
        private int mCreated_UID;
        private int mModified_UID;
        private int mDienstleistungsID;
        private int mVerrechnungsID;

        public int VerrechnungsID
        {
            get { return mVerrechnungsID; }
            set { mVerrechnungsID = value; }
        }
        public int DienstleistungsID
        {
            get { return mDienstleistungsID; }
            set { mDienstleistungsID = value; }
        }
        public int MainProjectID
        {
            get { return mMainProjectID; }
            set { mMainProjectID = value; }
        }
        public int CUContactID
        {
            get { return mCUContactID; }
            set { mCUContactID = value; }
        }
        public int CompanyID
        {
            get { return mCompanyID; }
            set { mCompanyID = value; }
        }
        public int ContactID
        {
            get { return mContactID; }
            set { mContactID = value; }
        }
        public string ProjectName
        {
            get { return mProjectName; }
            set { mProjectName = value; }
        }
        public string ProjectStatus
        {
            get { return mProjectStatus; }
            set { mProjectStatus = value; }
        }
        public string ProjectDescription
        {
            get { return mProjectDescription; }
            set { mProjectDescription = value; }
        }
        public string CompanyName
        {
            get { return mCompanyName; }
            set { mCompanyName = value; }
        }
        public string CompanyAddress
        {
            get { return mCompanyAddress; }
            set { mCompanyAddress = value; }
        }
        public string CompanyPLZ
        {
            get { return mCompanyPLZ; }
            set { mCompanyPLZ = value; }
        }
        public string CompanyOrt
        {
            get { return mCompanyOrt; }
            set { mCompanyOrt = value; }
        }
        public string ContactName
        {
            get { return mContactName; }
            set { mContactName = value; }
        }
        public string ContactPhone
        {
            get { return mContactPhone; }
            set { mContactPhone = value; }
        }
        public string ContactEmail
        {
            get { return mContactEmail; }
            set { mContactEmail = value; }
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

        /// <summary>
        /// Converts a value to its string form and doubles each single quote so it can sit inside a
        /// quoted SQL literal. Null gives an empty string. For example, O'Neil becomes O''Neil.
        /// </summary>
        private static string EscapeSql(object value)
        {
            return value == null ? string.Empty : value.ToString().Replace("'", "''");
        }


        #region " Constructor "
        /// <summary>
        /// Leaves every field at its default. Nothing is read from the database.
        /// </summary>
        public Project()
        { }

        /// <summary>
        /// Counts the project row whose date range contains the session's report date. A missing
        /// start or end date counts as an open bound, and a project with neither date always
        /// matches. Returns true when the count is above zero.
        /// </summary>
        public static bool IsActive(string projectid)
        {
            string q = @" select count(*) from main_project where main_project_id=@project_id and
                             (    (startdate IS NULL and @reportdate <= enddate) OR (enddate IS NULL and @reportdate >= startdate) or (startdate IS NULL and enddate IS NULL)  OR (@reportdate >= startdate AND @reportdate <= enddate)) ";

            SqlParameter[] pa = new SqlParameter[2];
            pa[0] = new SqlParameter("@project_id", SqlDbType.Int); pa[0].Value = projectid;
            // The report date comes from Session["reportStartDate"], so HttpContext.Current and
            // its session must exist when this is called.
            pa[1] = Utility.CreateParam("@reportdate", SqlDbType.SmallDateTime, System.Web.HttpContext.Current.Session["reportStartDate"]);

            // The scalar is converted to text and parsed back to int. A count query always yields
            // one value, so a project ID that does not exist gives 0 and false.
            int anzahl = int.Parse(SQLHelper.GetScalar(q, pa).ToString());
            if (anzahl > 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Reads the project, company and contact columns of one project from PROJECT_SEARCH_VIEW,
        /// matching the ID as a quoted, escaped string literal. Only the first row is used.
        /// </summary>
        public Project(object ProjectID)
        {
            string sql = SQLHelper.SQL_Select(
                    "*",
                    "PROJECT_SEARCH_VIEW",
                    string.Format("main_project_id='{0}'", EscapeSql(ProjectID))
            );

            using (SqlDataReader dr = SQLHelper.GetSingleResult(sql))
            {
                // If no row matches, the object keeps all of its defaults. Callers can detect this
                // because MainProjectID stays 0.
                if (dr.HasRows)
                {
                    dr.Read();
                    MainProjectID = DB.ToInt32(dr["main_project_id"]);
                    CUContactID = DB.ToInt32(dr["fk_cu_contact_id"]);
                    CompanyID = DB.ToInt32(dr["fk_company_id"]);
                    ContactID = DB.ToInt32(dr["fk_contact_id"]);
                    ProjectName = DB.ToString(dr["project_name"]);
                    StartDate = DB.ToDateTime(dr["project_startdate"]);
                    EndDate = DB.ToDateTime(dr["project_enddate"]);
                    // Unlike the other columns, project_status is converted with a plain ToString
                    // instead of DB.ToString.
                    ProjectStatus = dr["project_status"].ToString();
                    ProjectDescription = DB.ToString(dr["project_description"]);
                    CompanyName = DB.ToString(dr["company_name"]);
                    CompanyAddress = DB.ToString(dr["company_address"]);
                    CompanyPLZ = DB.ToString(dr["company_plz"]);
                    CompanyOrt = DB.ToString(dr["company_ort"]);

                    // Builds "surname, firstname" from the trimmed parts when both are present.
                    // For example, Muster and Anna give "Muster, Anna". When only one part is
                    // present, that part is used alone. When both are blank, ContactName stays
                    // null.
                    if (DB.ToString(dr["contact_surname"]).Trim().Length != 0 && DB.ToString(dr["contact_firstname"]).Trim().Length != 0)
                    {
                        ContactName = DB.ToString(dr["contact_surname"]).Trim() + ", " + DB.ToString(dr["contact_firstname"]).Trim();
                    }
                    else if (DB.ToString(dr["contact_surname"]).Trim().Length != 0 && DB.ToString(dr["contact_firstname"]).Trim().Length == 0)
                    {
                        // This branch and the next assign the untrimmed column value, so any
                        // surrounding spaces stay in ContactName.
                        ContactName = DB.ToString(dr["contact_surname"]);
                    }
                    else if (DB.ToString(dr["contact_surname"]).Trim().Length == 0 && DB.ToString(dr["contact_firstname"]).Trim().Length != 0)
                    {
                        ContactName = DB.ToString(dr["contact_firstname"]);
                    }

                    ContactPhone = DB.ToString(dr["contact_phone"]);
                    ContactEmail = DB.ToString(dr["contact_email"]);
                    // These two write the backing fields directly; the effect is the same as going
                    // through the properties.
                    mDienstleistungsID = DB.ToInt32(dr["default_servicetype_id"]);
                    mVerrechnungsID = DB.ToInt32(dr["default_profitability_type_id"]);
                }

                dr.Close();
            }
        }
        #endregion

        #region " Get "
        /// <summary>
        /// Returns the hourly rates of one main project, each with its service name and active
        /// flag, in the first table. The inner joins drop rates whose service type is missing.
        /// </summary>
        public static DataSet GetServices(object Mainproject_id, bool insert)
        {
            string sql = @" SELECT     hourly_rate_id, fk_service_type_id, rate, hourly_rate.active, SERVICE_TYPE.service_name
                            FROM         MAIN_PROJECT INNER JOIN
                            HOURLY_RATE ON MAIN_PROJECT.main_project_id = HOURLY_RATE.fk_main_project_id INNER JOIN
                            SERVICE_TYPE ON HOURLY_RATE.fk_service_type_id = SERVICE_TYPE.service_type_id
                            WHERE     (MAIN_PROJECT.main_project_id = '" + EscapeSql(Mainproject_id) + "')";

            DataSet ds = SQLHelper.ExecuteDataset(sql);
            if (insert)
            {
                // When insert is true, one empty row with all columns null is appended to the end
                // of the first table.
                ds.Tables[0].Rows.Add(ds.Tables[0].NewRow());
            }
            return ds;
        }

        /// <summary>
        /// Returns the subprojects of one main project, ordered by name. The IST column sums the
        /// durations of all reports of each subproject, whatever their report state. The left joins
        /// keep subprojects that have no service type or profitability type. The inner join on
        /// CU_CONTACT drops any subproject without a matching contact.
        /// </summary>
        public static DataSet GetSubprojects(object Mainproject_id, bool insert)
        {
            string sql = @" SELECT     SUB_PROJECT.sub_project_id, SUB_PROJECT.fk_main_project_id, SUB_PROJECT.sub_project_name, SUB_PROJECT.description, 
                            SUB_PROJECT.fk_responsibility_typ_id, SUB_PROJECT.expected_time, SUB_PROJECT.startdate, SUB_PROJECT.enddate, 
                            SUB_PROJECT.fk_project_state_type_id, SUB_PROJECT.fk_cu_contact_id, SUB_PROJECT.project_state_type_id, 
                            SUB_PROJECT.default_profitability_type_id, SUB_PROJECT.default_servicetype_id, SUB_PROJECT.created, SUB_PROJECT.modified, 
                            SUB_PROJECT.created_uid, SUB_PROJECT.modified_uid, REPORT_PROFITABILITY_TYPE.profitability_name, CU_CONTACT.username,
                            (SELECT     SUM(duration) AS Expr1
                            FROM          REPORT
                            WHERE      (fk_sub_project_id = SUB_PROJECT.sub_project_id)) AS IST, SERVICE_TYPE.service_name
                            FROM         MAIN_PROJECT INNER JOIN
                      SUB_PROJECT ON MAIN_PROJECT.main_project_id = SUB_PROJECT.fk_main_project_id INNER JOIN
                      CU_CONTACT ON SUB_PROJECT.fk_cu_contact_id = CU_CONTACT.contact_id left outer JOIN
                      SERVICE_TYPE ON SUB_PROJECT.default_servicetype_id = SERVICE_TYPE.service_type_id LEFT OUTER JOIN
                      REPORT_PROFITABILITY_TYPE ON SUB_PROJECT.default_profitability_type_id = REPORT_PROFITABILITY_TYPE.report_profitability_type_id
                    WHERE     (MAIN_PROJECT.main_project_id = '" + EscapeSql(Mainproject_id) + "') ORDER BY SUB_PROJECT.sub_project_name";


            DataSet ds = SQLHelper.ExecuteDataset(sql);
            if (insert)
            {
                // Same as in GetServices: an empty row is appended when insert is true.
                ds.Tables[0].Rows.Add(ds.Tables[0].NewRow());
            }
            return ds;
        }

        /// <summary>
        /// Returns a two-element array: index 0 is the sum of expected_time over the project's
        /// subprojects, and index 1 is the sum of report durations for the project.
        /// </summary>
        public static double[] GetSollIst(string projectid)
        {
            // Both values start at 0 and are only overwritten when the reader delivers a row.
            double[] erg = new double[2]; //0 Soll,1 Ist

            // Only reports with fk_report_state_type_id below 2 count toward IST. This is the same
            // state filter that Search applies to its saldo column.
            string q = @" SELECT    sum(expected_time) as soll,
                           (select sum(duration) 
                           from report inner join main_project on report.fk_main_project_id=main_project.main_project_id
                           where  fk_report_state_type_id<2 and main_project.main_project_id=@projectid) as IST
                           FROM      SUB_PROJECT 
                           where fk_main_project_id=@projectid";

            SqlParameter[] pa = new SqlParameter[1];
            pa[0]=new SqlParameter("@projectid",SqlDbType.Int);
            pa[0].Value=projectid;

            using (SqlDataReader r = SQLHelper.ExecuteReader(q,pa))
            {
                if (r.Read())
                {
                    erg[0] = DB.ToDouble(r["soll"]);
                    erg[1] = DB.ToDouble(r["ist"]);
                }
            }
            return erg;
        }
        #endregion

        #region " FillDropDown "
        /// <summary>
        /// Fills the list with the hourly_rate_id values of one project, each shown with its
        /// service name. There is no active filter. The left join keeps rates whose service type is
        /// missing.
        /// </summary>
        public static void FillServiceDropDown(ref DropDownList DropDown, string FilterValue)
        {
            Utility.FillDropDown(
                    ref DropDown,
                    string.Format(@"
                    SELECT  {0}.hourly_rate_id, {1}.service_name
                    FROM    {0} LEFT OUTER JOIN
                            {1} ON {0}.fk_service_type_id = {1}.service_type_id
                    WHERE     ({0}.fk_main_project_id = '{2}')
                    ",
                    "HOURLY_RATE",
                    "SERVICE_TYPE",
                    EscapeSql(FilterValue)
                    )
            );
        }

        /// <summary>
        /// Same query as the string overload of FillServiceDropDown, but limited to hourly rates
        /// whose active flag is '1'.
        /// </summary>
        public static void FillActiveServiceDropDown(ref DropDownList DropDown, string FilterValue)
        {
            Utility.FillDropDown(
                    ref DropDown,
                    string.Format(@"
                    SELECT  {0}.hourly_rate_id, {1}.service_name
                    FROM    {0} LEFT OUTER JOIN
                            {1} ON {0}.fk_service_type_id = {1}.service_type_id
                    WHERE   hourly_rate.active='1' and  ({0}.fk_main_project_id = '{2}')
                    ",
                    "HOURLY_RATE",
                    "SERVICE_TYPE",
                    EscapeSql(FilterValue)
                    )
            );
        }

        /// <summary>
        /// Unlike the string overload, the item values here are service_type_id rather than
        /// hourly_rate_id. Both the rate and the service type must be active, and the project ID is
        /// concatenated into the SQL as a number.
        /// </summary>
        public static void FillServiceDropDown(ref DropDownList DropDown, int project_id)
        {
            string sql = @" SELECT SERVICE_TYPE.service_type_id, SERVICE_TYPE.service_name
                            FROM         HOURLY_RATE INNER JOIN
                            SERVICE_TYPE ON HOURLY_RATE.fk_service_type_id = SERVICE_TYPE.service_type_id
                            WHERE     (HOURLY_RATE.active = 1) AND (SERVICE_TYPE.active = 1) AND (HOURLY_RATE.fk_main_project_id = " + project_id + ")";

            Utility.FillDropDown(ref DropDown, sql, 0);

        }
        #endregion

        #region " Insert, Update "
        /// <summary>
        /// Collects parameters for a new MAIN_PROJECT row and returns whatever Utility.InsertData
        /// returns. Created and modified both take the same date and user.
        /// </summary>
        public static int Insert(
                    object project_name,
                    object description,
                    object fk_cu_contact_id,
                    object fk_company_id,
                    object fk_contact_id,
                    object startdate,
                    object enddate,
                    object createdDate,
                    object createdUID,
					object verrechnungs_id,
					object dienstleistungs_id
            )
        {
            List<SqlParameter> p = new List<SqlParameter>();

            p.Add(Utility.CreateParam("@project_name", SqlDbType.VarChar, 50, project_name));
            p.Add(Utility.CreateParam("@description", SqlDbType.VarChar, 100, description));
            p.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));

            // A company ID that converts to 0 is sent as a null parameter. For example, "0" gives
            // @fk_company_id = null. The contact ID below follows the same rule.
            if (DB.ToInt32(fk_company_id) != 0)
                p.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            else
                p.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, null));
            if (DB.ToInt32(fk_contact_id) != 0)
                p.Add(Utility.CreateParam("@fk_contact_id", SqlDbType.Int, fk_contact_id));
            else
                p.Add(Utility.CreateParam("@fk_contact_id", SqlDbType.Int, null));

            p.Add(Utility.CreateParam("@startdate", SqlDbType.SmallDateTime, startdate));
            p.Add(Utility.CreateParam("@enddate", SqlDbType.SmallDateTime, enddate));
            p.Add(Utility.CreateParam("@created", SqlDbType.SmallDateTime, createdDate));
            p.Add(Utility.CreateParam("@created_uid", SqlDbType.Int, createdUID));
            // On insert, the modified stamp is set equal to the created stamp.
            p.Add(Utility.CreateParam("@modified", SqlDbType.SmallDateTime, createdDate));
            p.Add(Utility.CreateParam("@modified_uid", SqlDbType.Int, createdUID));
			
			// The optional default IDs get a parameter only when they are non-null and do not
			// print as an empty string. Otherwise no parameter for that column is added at all.
			if (verrechnungs_id != null && verrechnungs_id.ToString() != "")
                p.Add(Utility.CreateParam("@default_profitability_type_id", SqlDbType.Int,verrechnungs_id));
            if (dienstleistungs_id != null && dienstleistungs_id.ToString()!="")
                p.Add(Utility.CreateParam("@default_servicetype_id", SqlDbType.Int, dienstleistungs_id));
            return Utility.InsertData("MAIN_PROJECT", p.ToArray());
        }

        /// <summary>
        /// Builds the same parameter set as Insert, minus the created stamp, and passes it with
        /// main_project_id to Utility.UpdateData for MAIN_PROJECT.
        /// </summary>
        public static int Update(
            object main_project_id,
            object project_name,
            object description,
            object fk_cu_contact_id,
            object fk_company_id,
            object fk_contact_id,
            object startdate,
            object enddate,
            object modifieddate,
            object modified_uid,
			object verrechnungs_id,
            object dienstleistungs_id

           )
        {

            List<SqlParameter> p = new List<SqlParameter>();

            p.Add(Utility.CreateParam("@project_name", SqlDbType.VarChar, 50, project_name));
            p.Add(Utility.CreateParam("@description", SqlDbType.VarChar, 100, description));
            p.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));

            // As in Insert, company and contact IDs of 0 are sent as null.
            if (DB.ToInt32(fk_company_id) != 0)
                p.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            else
                p.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, null));
            if (DB.ToInt32(fk_contact_id) != 0)
                p.Add(Utility.CreateParam("@fk_contact_id", SqlDbType.Int, fk_contact_id));
            else
                p.Add(Utility.CreateParam("@fk_contact_id", SqlDbType.Int, null));

            p.Add(Utility.CreateParam("@startdate", SqlDbType.SmallDateTime, startdate));
            p.Add(Utility.CreateParam("@enddate", SqlDbType.SmallDateTime, enddate));
            p.Add(Utility.CreateParam("@modified", SqlDbType.SmallDateTime, modifieddate));
            p.Add(Utility.CreateParam("@modified_uid", SqlDbType.Int, modified_uid));
			
			// As in Insert, empty or null default IDs add no parameter at all.
			if (verrechnungs_id != null && verrechnungs_id.ToString() != "")
                p.Add(Utility.CreateParam("@default_profitability_type_id", SqlDbType.Int, verrechnungs_id));

            if (dienstleistungs_id != null && dienstleistungs_id.ToString() != "")
                p.Add(Utility.CreateParam("@default_servicetype_id", SqlDbType.Int, dienstleistungs_id));
			
            return Utility.UpdateData("MAIN_PROJECT", p.ToArray(), main_project_id);
        }
        #endregion

        #region " Search "
        /// <summary>
        /// Searches without a customer ID and without the active-only filter, by passing "0" for
        /// both.
        /// </summary>
        public static DataSet Search(String kunde, string projekt, string ort, string dauervon, string dauerbis, string saldo)
        {
            return Search(kunde, projekt, ort, dauervon, dauerbis, saldo, "0");
        }

        /// <summary>
        /// Searches for the given customer ID without the active-only filter, by passing "0" for
        /// onlyactive.
        /// </summary>
        public static DataSet Search(String kunde, string projekt, string ort, string dauervon, string dauerbis, string saldo, string kunden_id)
        {
            return Search(kunde, projekt, ort, dauervon, dauerbis, saldo, kunden_id, "0");
        }

        /// <summary>
        /// Lists main projects joined to their company contact. Each non-empty argument adds one
        /// condition. Saldo is the sum of report durations with state type below 2, and company2 is
        /// the company name joined to its formation.
        /// </summary>
        public static DataSet Search(String kunde, string projekt, string ort, string dauervon, string dauerbis, string saldo, string kunden_id, string onlyactive)
        {
            string sql = @" SELECT    MAIN_PROJECT.main_project_id, MAIN_PROJECT.project_name ,NL_CONTACT.company, NL_CONTACT.city, (SELECT     sum(duration) FROM REPORT where fk_main_project_id=MAIN_PROJECT.main_project_id and fk_report_state_type_id<2) as saldo, MAIN_PROJECT.startdate, MAIN_PROJECT.enddate, MAIN_PROJECT.project_state_type_id, NL_CONTACT.company + ' ' + NL_CONTACT.company_formation as company2
                            FROM         MAIN_PROJECT INNER JOIN
                            NL_CONTACT on MAIN_PROJECT.fk_company_id = NL_CONTACT.contact_id ";

            // Every condition starts with a four-character " AND" or " and" so that the prefix can
            // be cut off below. The placeholders {0} to {6} are filled in a single string.Format
            // at the end.
            string where = "";
            if (kunde != "")
            {
                where += " AND (NL_CONTACT.company LIKE '%{0}%' OR NL_CONTACT.company_formation LIKE '%{0}%')";
            }
            if (projekt != "")
            {
                where += " AND (MAIN_PROJECT.project_name LIKE '%{1}%')";
            }
            if (ort != "")
            {
                where += " AND (NL_CONTACT.city LIKE '%{2}%')";
            }
            // With only a start date, a project matches if that date lies within its range, if one
            // bound is missing and the date is on the open side, or if both bounds are missing.
            // Style 104 reads dates as dd.mm.yyyy.
            if (dauervon != "" && dauerbis == "")
            {
                where += @" AND ((Convert(datetime, '{3}', 104) between main_project.startdate and main_project.enddate ) 
                                or
                               (Convert(datetime, '{3}', 104) >= main_project.startdate and main_project.enddate is null ) 
                                or
                               (Convert(datetime, '{3}', 104) <= main_project.enddate and main_project.startdate is null ) 
                                or (main_project.enddate is null and main_project.startdate is null)) ";
            }
            // With both dates, a project matches if its range overlaps the period, with missing
            // bounds treated as open. An end date given without a start date adds no date
            // condition.
            if (dauerbis != "" && dauervon != "")
            {
                where += @" AND ((main_project.enddate is null and main_project.startdate is null)
                                or (main_project.startdate is null and main_project.enddate between Convert(datetime, '{3}', 104) and Convert(datetime, '{4}', 104))
                                or (main_project.enddate is null and main_project.startdate <= Convert(datetime, '{4}', 104))
                                or (main_project.startdate <= Convert(datetime, '{4}', 104) and main_project.enddate >= Convert(datetime, '{3}', 104)))";
            }
            // Keeps projects whose summed duration divided by 60 is at least the given number. The
            // number is converted to float by the SQL server.
            if (saldo != "")
            {
                where += @" AND ((SELECT     sum(duration/60) FROM REPORT where fk_main_project_id=MAIN_PROJECT.main_project_id and fk_report_state_type_id<2) >= CONVERT(float, '{5}'))  ";
            }

            // A customer ID of null, "" or "0" means no customer filter.
            if (kunden_id != null && kunden_id != "0" && kunden_id != "")
            {
                where += " and NL_Contact.contact_id='{6}'";
            }

            // onlyactive "1" restricts the result to projects with project_state_type_id 1; any
            // other value leaves the state unfiltered.
            if (onlyactive == "1")
            {
                where += " and MAIN_Project.project_state_type_id=1 ";
            }

            // Cuts the leading " AND" and prefixes " where ". For example, " AND (x) and y"
            // becomes " where  (x) and y". With no conditions, only the ORDER BY is appended.
            if (where.Length > 0)
            {
                where = " where " + where.Substring(4);
            }
            where += " order by MAIN_PROJECT.project_name asc";

            // The whole statement, including the SELECT text, goes through string.Format, so any
            // literal brace added to the SQL must be doubled. All seven values are escaped and
            // passed even when their placeholder is unused.
            sql = string.Format(sql + where, EscapeSql(kunde), EscapeSql(projekt), EscapeSql(ort), EscapeSql(dauervon), EscapeSql(dauerbis), EscapeSql(saldo), EscapeSql(kunden_id));
            return SQLHelper.ExecuteDataset(sql);
        }
        #endregion
    }


    /// <summary>
    /// A list of all CU_CONTACT users, loaded in full by the constructor and ordered by username.
    /// </summary>
    public class CU_Contacts : List<CU_Contact>
    {
        public CU_Contacts()
        {
            // An empty WHERE string selects every row; the last argument gives the sort column.
            string q = SQLHelper.SQL_Select(
                    "contact_id, role_id, report_role_id, username",
                    "CU_CONTACT",
                    string.Empty,
                    "username"
                    );

            using (SqlDataReader dr = SQLHelper.ExecuteReader(q))
            {
                while (dr.Read())
                {
                    CU_Contact contact = new CU_Contact();
                    contact.ContactID = DB.ToInt32(dr["contact_id"]);
                    contact.RoleID = DB.ToInt32(dr["role_id"]);
                    contact.ReportRoleID = DB.ToInt32(dr["report_role_id"]);
                    // User names are stored upper-cased, so comparisons against them need
                    // upper-case input.
                    contact.UserName = DB.ToString(dr["username"]).ToUpper();

                    this.Add(contact);
                }

                dr.Close();
            }
        }
    } // class
}
