/*
 * Represents one support case and the operations on the SUPPORT table. The constructor reads a
 * case by id from SUPPORT_SEARCH_VIEW into private fields exposed as properties, keeping only the
 * dates that pass DB.IsDate. The static Insert and Update methods bind their object arguments as
 * typed parameters and write the SUPPORT row through Utility. After writing, Update also copies
 * the project, sub-project and hourly-rate ids to the reports linked to the case through
 * Report.UpdateReportsFromSupport. The Fill methods load the support lookup tables (priority,
 * type, state, area, sub-area and contacts) into web controls.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Collections.Generic;

namespace Renmenex.Reporting
{
    /// <summary>
    /// Marked Serializable; all its fields are ints, DateTimes or strings, so an instance can be
    /// serialized as it is.
    /// </summary>
    [Serializable]
    public class Support
    {
        public int SupportID
        {
            get { return mSupportID; }
            set { mSupportID = value; }
        }

        public int SupportTypeID
        {
            get { return mSupportTypeID; }
            set { mSupportTypeID = value; }
        }

        public int PriorityTypeID
        {
            get { return mPriorityTypeID; }
            set { mPriorityTypeID = value; }
        }

        public int CreatorID
        {
            get { return mCreatorID; }
            set { mCreatorID = value; }
        }

        public int ResponsibleID
        {
            get { return mResponsibleID; }
            set { mResponsibleID = value; }
        }

        public int InformerID
        {
            get { return mInformerID; }
            set { mInformerID = value; }
        }

        public int SupportAreaID
        {
            get { return mSupportAreaID; }
            set { mSupportAreaID = value; }
        }

        public int SupportSubAreaID
        {
            get { return mSupportSubAreaID; }
            set { mSupportSubAreaID = value; }
        }

        public int SupportStateTypeID
        {
            get { return mSupportStateTypeID; }
            set { mSupportStateTypeID = value; }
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

        public int HourlyRateID
        {
            get { return mHourlyRateID; }
            set { mHourlyRateID = value; }
        }

        public int ExpectedTime
        {
            get { return mExpectedTime; }
            set { mExpectedTime = value; }
        }

        public int TotalTime
        {
            get { return mTotalTime; }
            set { mTotalTime = value; }
        }

        public DateTime CreateDate
        {
            get { return mCreateDate; }
            set { mCreateDate = value; }
        }

        public DateTime StartDate
        {
            get { return mStartDate; }
            set { mStartDate = value; }
        }

        public DateTime ResponseDate
        {
            get { return mResponseDate; }
            set { mResponseDate = value; }
        }

        public DateTime InfoDate
        {
            get { return mInfoDate; }
            set { mInfoDate = value; }
        }

        public DateTime EndDate
        {
            get { return mEndDate; }
            set { mEndDate = value; }
        }

        public string Title
        {
            get { return mTitle; }
            set { mTitle = value; }
        }

        public string Description
        {
            get { return mDescription; }
            set { mDescription = value; }
        }

        public string ProblemText
        {
            get { return mProblemText; }
            set { mProblemText = value; }
        }

        public string SolutionText
        {
            get { return mSolutionText; }
            set { mSolutionText = value; }
        }

        /// <summary>
        /// SupportID is an object and is bound to an Int parameter, so the conversion to int
        /// happens when the query runs. The WHERE text uses the parameter and never the raw value.
        /// </summary>
        public Support(object SupportID)
        {
            string strSql = SQLHelper.SQL_Select("*", "SUPPORT_SEARCH_VIEW", "support_id=@support_id");

            SqlParameter[] parameters = new SqlParameter[]
            {
                new SqlParameter("@support_id", SqlDbType.Int)
            };
            parameters[0].Value = SupportID;

            using (SqlDataReader Reader = SQLHelper.ExecuteReader(strSql, parameters))
            {
                // HasRows guards the single Read; when no case matches, ints stay 0, dates stay
                // DateTime.MinValue and strings stay null.
                if (Reader.HasRows)
                {
                    Reader.Read();

                    // this. is required because the constructor parameter is also named SupportID
                    // and would otherwise hide the property.
                    this.SupportID = DB.ToInt32(Reader["support_id"]);
                    SupportTypeID = DB.ToInt32(Reader["fk_support_type_id"]);
                    PriorityTypeID = DB.ToInt32(Reader["fk_priority_type_id"]);

                    CreatorID = DB.ToInt32(Reader["fk_creator_id"]);
                    ResponsibleID = DB.ToInt32(Reader["fk_responsible_id"]);
                    InformerID = DB.ToInt32(Reader["fk_informer_id"]);
                    SupportAreaID = DB.ToInt32(Reader["fk_support_area_id"]);
                    SupportSubAreaID = DB.ToInt32(Reader["fk_support_sub_area_id"]);
                    SupportStateTypeID = DB.ToInt32(Reader["fk_support_state_type_id"]);

                    CompanyID = DB.ToInt32(Reader["fk_company_id"]);
                    ContactID = DB.ToInt32(Reader["fk_contact_id"]);

                    MainProjectID = DB.ToInt32(Reader["fk_main_project_id"]);
                    SubProjectID = DB.ToInt32(Reader["fk_sub_project_id"]);

                    HourlyRateID = DB.ToInt32(Reader["fk_hourly_rate_id"]);

                    // Times are read as plain integers; Insert and Update store expected_time
                    // through DB.ConvertTimeToInt, so the value here is already in that integer
                    // form.
                    ExpectedTime = DB.ToInt32(Reader["expected_time"]);
                    TotalTime = DB.ToInt32(Reader["total_time"]);
                    
                    // Each date is assigned only when DB.IsDate accepts the column value;
                    // otherwise the property keeps DateTime.MinValue, which callers have to treat
                    // as "not set".
                    if (DB.IsDate(Reader["createdate"]))
                    {
                        CreateDate = DB.ToDateTime(Reader["createdate"]);
                    }

                    if (DB.IsDate(Reader["startdate"]))
                    {
                        StartDate = DB.ToDateTime(Reader["startdate"]);
                    }

                    if (DB.IsDate(Reader["responsedate"]))
                    {
                        ResponseDate = DB.ToDateTime(Reader["responsedate"]);
                    }

                    if (DB.IsDate(Reader["infodate"]))
                    {
                        InfoDate = DB.ToDateTime(Reader["infodate"]);
                    }

                    if (DB.IsDate(Reader["enddate"]))
                    {
                        EndDate = DB.ToDateTime(Reader["enddate"]);
                    }

                    // The four text columns are read with DB.ToString.
                    Title = DB.ToString(Reader["title"]);
                    Description = DB.ToString(Reader["description"]);
                    ProblemText = DB.ToString(Reader["problem_text"]);
                    SolutionText = DB.ToString(Reader["solution_text"]);

                }

                Reader.Close();
            }
        }
        
        /// <summary>
        /// Binds the 22 arguments as typed parameters and inserts one SUPPORT row, returning the
        /// integer from Utility.InsertData. No parameter is passed for createdate, total_time or
        /// support_id, so those columns are not set from here. Note the text limits: title is
        /// NVarChar(250), description only VarChar(50), and problem_text and solution_text are
        /// Text.
        /// </summary>
        public static int Insert(Object fk_support_type_id, Object fk_priority_type_id, Object fk_creator_id, Object fk_responsible_id, Object fk_informer_id, Object fk_support_area_id, Object fk_support_sub_area_id, Object fk_support_state_type_id, Object fk_company_id, Object fk_contact_id, Object fk_main_project_id, Object fk_sub_project_id, Object fk_hourly_rate_id, Object expected_time, Object startdate, Object responsedate, Object infodate, Object enddate, Object title, Object description, Object problem_text, Object solution_text)
        {
            List<SqlParameter> Parameters = new List<SqlParameter>();
            Parameters.Add(Utility.CreateParam("@fk_support_type_id", SqlDbType.Int, fk_support_type_id));
            Parameters.Add(Utility.CreateParam("@fk_priority_type_id", SqlDbType.Int, fk_priority_type_id));
            Parameters.Add(Utility.CreateParam("@fk_creator_id", SqlDbType.Int, fk_creator_id));
            Parameters.Add(Utility.CreateParam("@fk_responsible_id", SqlDbType.Int, fk_responsible_id));
            Parameters.Add(Utility.CreateParam("@fk_informer_id", SqlDbType.Int, fk_informer_id));
            Parameters.Add(Utility.CreateParam("@fk_support_area_id", SqlDbType.Int, fk_support_area_id));
            Parameters.Add(Utility.CreateParam("@fk_support_sub_area_id", SqlDbType.Int, fk_support_sub_area_id));
            Parameters.Add(Utility.CreateParam("@fk_support_state_type_id", SqlDbType.Int, fk_support_state_type_id));
            Parameters.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            Parameters.Add(Utility.CreateParam("@fk_contact_id", SqlDbType.Int, fk_contact_id));
            Parameters.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            Parameters.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, fk_sub_project_id));
            Parameters.Add(Utility.CreateParam("@fk_hourly_rate_id", SqlDbType.Int, fk_hourly_rate_id));
            // expected_time is the only argument converted before binding; DB.ConvertTimeToInt
            // turns the caller's time value into the integer the Int column stores.
            Parameters.Add(Utility.CreateParam("@expected_time", SqlDbType.Int, DB.ConvertTimeToInt(expected_time)));
            Parameters.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, startdate));
            Parameters.Add(Utility.CreateParam("@responsedate", SqlDbType.DateTime, responsedate));
            Parameters.Add(Utility.CreateParam("@infodate", SqlDbType.DateTime, infodate));
            Parameters.Add(Utility.CreateParam("@enddate", SqlDbType.DateTime, enddate));
            Parameters.Add(Utility.CreateParam("@title", SqlDbType.NVarChar, 250, title));
            Parameters.Add(Utility.CreateParam("@description", SqlDbType.VarChar, 50, description));
            Parameters.Add(Utility.CreateParam("@problem_text", SqlDbType.Text, problem_text));
            Parameters.Add(Utility.CreateParam("@solution_text", SqlDbType.Text, solution_text));

            return Utility.InsertData("SUPPORT", Parameters.ToArray());
        }

        /// <summary>
        /// Runs two writes in order. First the SUPPORT row identified by support_id gets the same
        /// 22 columns as Insert. Only after that call returns are the linked reports updated. The
        /// method returns the result of the SUPPORT update; nothing is kept from the report update.
        /// </summary>
        public static int Update(object support_id, Object fk_support_type_id, Object fk_priority_type_id, Object fk_creator_id, Object fk_responsible_id, Object fk_informer_id, Object fk_support_area_id, Object fk_support_sub_area_id, Object fk_support_state_type_id, Object fk_company_id, Object fk_contact_id, Object fk_main_project_id, Object fk_sub_project_id, Object fk_hourly_rate_id, Object expected_time, Object startdate, Object responsedate, Object infodate, Object enddate, Object title, Object description, Object problem_text, Object solution_text)
        {
            List<SqlParameter> Parameters = new List<SqlParameter>();
            Parameters.Add(Utility.CreateParam("@fk_support_type_id", SqlDbType.Int, fk_support_type_id));
            Parameters.Add(Utility.CreateParam("@fk_priority_type_id", SqlDbType.Int, fk_priority_type_id));
            Parameters.Add(Utility.CreateParam("@fk_creator_id", SqlDbType.Int, fk_creator_id));
            Parameters.Add(Utility.CreateParam("@fk_responsible_id", SqlDbType.Int, fk_responsible_id));
            Parameters.Add(Utility.CreateParam("@fk_informer_id", SqlDbType.Int, fk_informer_id));
            Parameters.Add(Utility.CreateParam("@fk_support_area_id", SqlDbType.Int, fk_support_area_id));
            Parameters.Add(Utility.CreateParam("@fk_support_sub_area_id", SqlDbType.Int, fk_support_sub_area_id));
            Parameters.Add(Utility.CreateParam("@fk_support_state_type_id", SqlDbType.Int, fk_support_state_type_id));
            Parameters.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            Parameters.Add(Utility.CreateParam("@fk_contact_id", SqlDbType.Int, fk_contact_id));
            Parameters.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            Parameters.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, fk_sub_project_id));
            Parameters.Add(Utility.CreateParam("@fk_hourly_rate_id", SqlDbType.Int, fk_hourly_rate_id));
            Parameters.Add(Utility.CreateParam("@expected_time", SqlDbType.Int, DB.ConvertTimeToInt(expected_time)));
            Parameters.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, startdate));
            Parameters.Add(Utility.CreateParam("@responsedate", SqlDbType.DateTime, responsedate));
            Parameters.Add(Utility.CreateParam("@infodate", SqlDbType.DateTime, infodate));
            Parameters.Add(Utility.CreateParam("@enddate", SqlDbType.DateTime, enddate));
            Parameters.Add(Utility.CreateParam("@title", SqlDbType.NVarChar, 250, title));
            Parameters.Add(Utility.CreateParam("@description", SqlDbType.VarChar, 50, description));
            Parameters.Add(Utility.CreateParam("@problem_text", SqlDbType.Text, problem_text));
            Parameters.Add(Utility.CreateParam("@solution_text", SqlDbType.Text, solution_text));
            // result holds the value returned by UpdateData for the SUPPORT row.
            int result = Utility.UpdateData("SUPPORT", Parameters.ToArray(), support_id);

            // A new list is needed because the report update receives only the three
            // project-related columns, not the full SUPPORT set.
            Parameters = new List<SqlParameter>();
            Parameters.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            Parameters.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, fk_sub_project_id));
            // The hourly rate id is written to the reports under the parameter name
            // @fk_service_type_id, so on the report side it lands in the service type column.
            Parameters.Add(Utility.CreateParam("@fk_service_type_id", SqlDbType.Int, fk_hourly_rate_id));

            // support_id selects which reports Report.UpdateReportsFromSupport changes.
            Report.UpdateReportsFromSupport(support_id, Parameters.ToArray());

            return result;
        }

        /// <summary>
        /// Loads the priority types into a radio list; the query is built by SQLHelper.SQL_Select
        /// from priority_type_id and name.
        /// </summary>
        public static void FillPriorityRadioButtonList (ref RadioButtonList RadioButtonList)
        {
            string strSql = SQLHelper.SQL_Select("priority_type_id, name", "SUPPORT_PRIORITY_TYPE");
            Utility.FillRadioList(ref RadioButtonList, strSql);
        }

        /// <summary>
        /// Loads support types; the pattern is the same as the other fill helpers with a fixed
        /// table and column pair.
        /// </summary>
        public static void FillSupportDropDown (ref DropDownList DropDown)
        {
            string strSql = SQLHelper.SQL_Select("support_type_id, name", "SUPPORT_TYPE");
            Utility.FillDropDown(ref DropDown, strSql);
        }

        public static void FillStatusDropDown (ref DropDownList DropDown)
        {

            string strSql = SQLHelper.SQL_Select("state_type_id, name", "SUPPORT_STATE_TYPE");
            Utility.FillDropDown(ref DropDown, strSql);
        }

        public static void FillAreaDropDown (ref DropDownList DropDown)
        {

            string strSql = SQLHelper.SQL_Select("area_id, name", "SUPPORT_AREA");
            Utility.FillDropDown(ref DropDown, strSql);
        }

        /// <summary>
        /// int.TryParse sets AreaID to 0 on empty or non-numeric input, so the query then filters
        /// on fk_area_id = 0. For example, "7" gives WHERE (fk_area_id = 7) and "abc" gives
        /// fk_area_id = 0. Only the parsed integer is formatted into the SQL text, and results are
        /// sorted by name.
        /// </summary>
        public static void FillSubAreaDropDown (ref DropDownList DropDown, string FilterValue)
        {
            int AreaID;
            int.TryParse(FilterValue, out AreaID);

            string strSql = String.Format(
                    @"
                    SELECT sub_area_id, name
                    FROM {0}
                    WHERE (fk_area_id = {1})
                    ORDER BY name
                    ", "SUPPORT_SUB_AREA", AreaID);

            Utility.FillDropDown(ref DropDown, strSql, 0);
        }

        public static void FillCuContactDropDown (ref DropDownList DropDown)
        {
            // Lists only contacts with status = 1 and excludes contact_id 0. Usernames are
            // upper-cased in SQL and aliased back to username so the display column keeps its
            // name.
            string strSql = SQLHelper.SQL_Select("contact_id, UPPER(username) as 'username'", "CU_CONTACT", "(status = 1) AND (contact_id <> 0)", "username");
            Utility.FillDropDown(ref DropDown, strSql, 0);
        }

        #region Fields

        /// <summary>
        /// Ints default to 0 and DateTimes to DateTime.MinValue until the constructor or a setter
        /// assigns them.
        /// </summary>
        private int mSupportID, mSupportTypeID, mPriorityTypeID, mCreatorID, mResponsibleID, mInformerID, mSupportAreaID, mSupportSubAreaID,
            mSupportStateTypeID, mCompanyID, mContactID, mMainProjectID, mSubProjectID, mHourlyRateID, mExpectedTime, mTotalTime;

        private DateTime mCreateDate, mStartDate, mResponseDate, mInfoDate, mEndDate;
        
        private string mTitle, mDescription, mProblemText, mSolutionText;

        #endregion
    }
}
