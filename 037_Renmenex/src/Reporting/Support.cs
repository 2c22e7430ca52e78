/*
 * Loads one support case from SUPPORT_SEARCH_VIEW into a serializable object, writes support cases
 * to the SUPPORT table, and fills web list controls from the support lookup tables. The
 * constructor reads the first matching row into private fields behind plain properties. Insert and
 * Update do not use an instance: each builds typed SqlParameter lists from loose arguments and
 * hands them to Utility. Update then sends the project and hourly-rate values on to
 * Report.UpdateReportsFromSupport, so the reports tied to a case follow changes to it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Data;
using System.Data.SqlClient;
using Renmenex.Reporting;



namespace Reporting
{
    /// <summary>
    /// Marked Serializable, and every field is an int, DateTime or string, so a loaded instance can
    /// be serialized with its state intact.
    /// </summary>
    [Serializable]
    public class Support
    {
        /// <summary>
        /// Backing fields are read and written only through the matching properties. A field the
        /// constructor does not set keeps its default: 0 for ints, DateTime.MinValue for dates,
        /// null for strings.
        /// </summary>
        int mSupportID;
        int mSupportTypeID;
        int mPriorityTypeID;
        int mCreatorID;
        int mResponsibleID;
        int mInformerID;
        int mSupportAreaID;
        int mSupportSubAreaID;
        int mSupportStateTypeID;
        int mCompanyID;
        int mContactID;
        int mMainProjectID;
        int mSubProjectID;
        int mHourlyRateID;
        /// <summary>
        /// The constructor copies the stored expected_time integer straight into this field. Insert
        /// and Update instead pass their argument through DB.ConvertTimeToInt, so the value read
        /// here is already in the stored form.
        /// </summary>
        int mExpectedTime;
        int mTotalTime;
        /// <summary>
        /// A date field stays DateTime.MinValue when its column does not pass DB.IsDate. Callers
        /// can compare against MinValue to detect a missing date.
        /// </summary>
        DateTime mCreateDate;
        DateTime mStartDate;
        DateTime mResponseDate;
        DateTime mInfoDate;
        DateTime mEndDate;
        string mTitle;
        string mDescription;
        string mProblemText;
        string mSolutionText;


        /// <summary>
        /// The setters have no validation and no database effect. Changing a property does not
        /// persist anything, because the static Insert and Update take their own arguments rather
        /// than an instance.
        /// </summary>
        public int SupportID { get { return mSupportID; } set{mSupportID=value; } }
        public int SupportTypeID { get { return mSupportTypeID; } set{mSupportTypeID=value; } }
        public int PriorityTypeID { get { return mPriorityTypeID; } set{mPriorityTypeID=value; } }
        public int CreatorID { get { return mCreatorID; } set{mCreatorID=value; } }
        public int ResponsibleID { get { return mResponsibleID; } set{mResponsibleID=value; } }
        public int InformerID { get { return mInformerID; } set{mInformerID=value; } }
        public int SupportAreaID { get { return mSupportAreaID; } set{mSupportAreaID=value; } }
        public int SupportSubAreaID { get { return mSupportSubAreaID; } set{mSupportSubAreaID=value; } }
        public int SupportStateTypeID { get { return mSupportStateTypeID; } set{mSupportStateTypeID=value; } }
        public int CompanyID { get { return mCompanyID; } set{mCompanyID=value; } }
        public int ContactID { get { return mContactID; } set{mContactID=value; } }
        public int MainProjectID { get { return mMainProjectID; } set{mMainProjectID=value; } }
        public int SubProjectID { get { return mSubProjectID; } set{mSubProjectID=value; } }
        public int HourlyRateID { get { return mHourlyRateID; } set{mHourlyRateID=value; } }
        public int ExpectedTime { get { return mExpectedTime; } set{mExpectedTime=value; } }
        public int TotalTime { get { return mTotalTime; } set{mTotalTime=value; } }
        public DateTime CreateDate { get { return mCreateDate; } set{mCreateDate=value; } }
        public DateTime StartDate { get { return mStartDate; } set{mStartDate=value; } }
        public DateTime ResponseDate { get { return mResponseDate; } set{mResponseDate=value; } }
        public DateTime InfoDate { get { return mInfoDate; } set{mInfoDate=value; } }
        public DateTime EndDate { get { return mEndDate; } set{mEndDate=value; } }
        public string Title { get { return mTitle; } set{mTitle=value; } }
        public string Description { get { return mDescription; } set{mDescription=value; } }
        public string ProblemText { get { return mProblemText; } set{mProblemText=value; } }
        public string SolutionText { get { return mSolutionText; } set{mSolutionText=value; } }

        /// <summary>
        /// Takes the id as object so raw request or grid values can be passed in. A missing id
        /// produces an instance whose fields all hold their defaults, not an exception from this
        /// code.
        /// </summary>
        public Support(object SupportID)
        {
            // The id is passed through DB.ToInt32 before it is formatted into the filter, so the
            // filter text holds an integer rather than the caller's raw object.
            string sql = SQLHelper.SQL_Select("*", "SUPPORT_SEARCH_VIEW", string.Format("support_id={0}", DB.ToInt32(SupportID)));
            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql))
            {
                // With no matching row the reader is never read, and all fields keep their
                // defaults. For example, SupportID stays 0.
                if (dr.HasRows)
                {
                    // Only the first row is read, so a filter that matched several rows would load
                    // the first one and ignore the rest.
                    dr.Read();
                    this.SupportID = DB.ToInt32((dr["support_id"]));
                    this.SupportTypeID = DB.ToInt32((dr["fk_support_type_id"]));
                    this.PriorityTypeID = DB.ToInt32((dr["fk_priority_type_id"]));
                    this.CreatorID = DB.ToInt32((dr["fk_creator_id"]));
                    this.ResponsibleID = DB.ToInt32((dr["fk_responsible_id"]));
                    this.InformerID = DB.ToInt32((dr["fk_informer_id"]));
                    this.SupportAreaID = DB.ToInt32((dr["fk_support_area_id"]));
                    this.SupportSubAreaID = DB.ToInt32((dr["fk_support_sub_area_id"]));
                    this.SupportStateTypeID = DB.ToInt32((dr["fk_support_state_type_id"]));
                    this.CompanyID = DB.ToInt32((dr["fk_company_id"]));
                    this.ContactID = DB.ToInt32((dr["fk_contact_id"]));
                    this.MainProjectID = DB.ToInt32((dr["fk_main_project_id"]));
                    this.SubProjectID = DB.ToInt32((dr["fk_sub_project_id"]));
                    this.HourlyRateID = DB.ToInt32((dr["fk_hourly_rate_id"]));
                    this.ExpectedTime = DB.ToInt32((dr["expected_time"]));
                    this.TotalTime = DB.ToInt32((dr["total_time"]));
                    // Each date is assigned only when the column holds a date, so a null date
                    // column leaves that field at DateTime.MinValue instead of being converted.
                    if(DB.IsDate(dr["createdate"])){this.CreateDate = DB.ToDateTime((dr["createdate"]));}
                    if (DB.IsDate(dr["startdate"])) { this.StartDate = DB.ToDateTime((dr["startdate"])); }
                    if (DB.IsDate(dr["responsedate"])) { this.ResponseDate = DB.ToDateTime((dr["responsedate"])); }
                    if (DB.IsDate(dr["infodate"])) { this.InfoDate = DB.ToDateTime((dr["infodate"])); }
                    if (DB.IsDate(dr["enddate"])) { this.EndDate = DB.ToDateTime((dr["enddate"])); }
                    // Text columns go through DB.ToString. The four long-text fields are the last
                    // values copied before the reader closes.
                    this.Title = DB.ToString((dr["title"]));
                    this.Description = DB.ToString((dr["description"]));
                    this.ProblemText = DB.ToString((dr["problem_text"]));
                    this.SolutionText = DB.ToString((dr["solution_text"]));
                }
                // Closes the reader explicitly. The using block still disposes it when the block
                // exits.
                dr.Close();
            }
        }

        /// <summary>
        /// Creates a SUPPORT row from untyped arguments and returns the int produced by
        /// Utility.InsertData. total_time and createdate are not among the parameters, so this
        /// method never supplies them.
        /// </summary>
        public static int Insert(
            object fk_support_type_id,
            object fk_priority_type_id,
            object fk_creator_id,
            object fk_responsible_id,
            object fk_informer_id,
            object fk_support_area_id,
            object fk_support_sub_area_id,
            object fk_support_state_type_id,
            object fk_company_id,
            object fk_contact_id,
            object fk_main_project_id,
            object fk_sub_project_id,
            object fk_hourly_rate_id,
            object expected_time,
            object startdate,
            object responsedate,
            object infodate,
            object enddate,
            object title,
            object description,
            object problem_text,
            object solution_text
            )
        {
            // Each parameter is named after its column with an @ prefix. These are the same column
            // names the constructor reads back from the view.
            List<SqlParameter> myList = new List<SqlParameter>();
            myList.Add(Utility.CreateParam("@fk_support_type_id", SqlDbType.Int, fk_support_type_id));
            myList.Add(Utility.CreateParam("@fk_priority_type_id", SqlDbType.Int, fk_priority_type_id));
            myList.Add(Utility.CreateParam("@fk_creator_id", SqlDbType.Int, fk_creator_id));
            myList.Add(Utility.CreateParam("@fk_responsible_id", SqlDbType.Int, fk_responsible_id));
            myList.Add(Utility.CreateParam("@fk_informer_id", SqlDbType.Int, fk_informer_id));
            myList.Add(Utility.CreateParam("@fk_support_area_id", SqlDbType.Int, fk_support_area_id));
            myList.Add(Utility.CreateParam("@fk_support_sub_area_id", SqlDbType.Int, fk_support_sub_area_id));
            myList.Add(Utility.CreateParam("@fk_support_state_type_id", SqlDbType.Int, fk_support_state_type_id));
            myList.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            myList.Add(Utility.CreateParam("@fk_contact_id", SqlDbType.Int, fk_contact_id));
            myList.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            myList.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, fk_sub_project_id));
            myList.Add(Utility.CreateParam("@fk_hourly_rate_id", SqlDbType.Int, fk_hourly_rate_id));
            // expected_time is the only argument converted here, via DB.ConvertTimeToInt. Every
            // other argument goes to CreateParam unchanged, typed only by the SqlDbType given.
            myList.Add(Utility.CreateParam("@expected_time", SqlDbType.Int, (object)DB.ConvertTimeToInt(expected_time)));
            myList.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, startdate));
            myList.Add(Utility.CreateParam("@responsedate", SqlDbType.DateTime, responsedate));
            myList.Add(Utility.CreateParam("@infodate", SqlDbType.DateTime, infodate));
            myList.Add(Utility.CreateParam("@enddate", SqlDbType.DateTime, enddate));
            // title is sent as NVarChar with size 250, and description as VarChar with size 50.
            // The problem and solution texts are sent as Text with no size.
            myList.Add(Utility.CreateParam("@title", SqlDbType.NVarChar, 250, title));
            myList.Add(Utility.CreateParam("@description", SqlDbType.VarChar, 50, description));
            myList.Add(Utility.CreateParam("@problem_text", SqlDbType.Text, problem_text));
            myList.Add(Utility.CreateParam("@solution_text", SqlDbType.Text, solution_text));

            // The parameter array goes to Utility.InsertData together with the table name SUPPORT.
            return Utility.InsertData("SUPPORT", myList.ToArray());
        }
        /// <summary>
        /// Overwrites an existing SUPPORT row and then updates the reports linked to it. The
        /// returned value comes from the SUPPORT update alone.
        /// </summary>
        public static int Update(
            object support_id,
            object fk_support_type_id,
            object fk_priority_type_id,
            object fk_creator_id,
            object fk_responsible_id,
            object fk_informer_id,
            object fk_support_area_id,
            object fk_support_sub_area_id,
            object fk_support_state_type_id,
            object fk_company_id,
            object fk_contact_id,
            object fk_main_project_id,
            object fk_sub_project_id,
            object fk_hourly_rate_id,
            object expected_time,
            object startdate,
            object responsedate,
            object infodate,
            object enddate,
            object title,
            object description,
            object problem_text,
            object solution_text
            )
        {
            //------------------------------update support ---------------------------
            List<SqlParameter> myList = new List<SqlParameter>();
            // This list has the same parameters and types as Insert. support_id is not in it; it
            // is passed separately to UpdateData to pick the row.
            myList.Add(Utility.CreateParam("@fk_support_type_id", SqlDbType.Int, fk_support_type_id));
            myList.Add(Utility.CreateParam("@fk_priority_type_id", SqlDbType.Int, fk_priority_type_id));
            myList.Add(Utility.CreateParam("@fk_creator_id", SqlDbType.Int, fk_creator_id));
            myList.Add(Utility.CreateParam("@fk_responsible_id", SqlDbType.Int, fk_responsible_id));
            myList.Add(Utility.CreateParam("@fk_informer_id", SqlDbType.Int, fk_informer_id));
            myList.Add(Utility.CreateParam("@fk_support_area_id", SqlDbType.Int, fk_support_area_id));
            myList.Add(Utility.CreateParam("@fk_support_sub_area_id", SqlDbType.Int, fk_support_sub_area_id));
            myList.Add(Utility.CreateParam("@fk_support_state_type_id", SqlDbType.Int, fk_support_state_type_id));
            myList.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            myList.Add(Utility.CreateParam("@fk_contact_id", SqlDbType.Int, fk_contact_id));
            myList.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            myList.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, fk_sub_project_id));
            myList.Add(Utility.CreateParam("@fk_hourly_rate_id", SqlDbType.Int, fk_hourly_rate_id));
            myList.Add(Utility.CreateParam("@expected_time", SqlDbType.Int, (object)DB.ConvertTimeToInt(expected_time)));
            myList.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, startdate));
            myList.Add(Utility.CreateParam("@responsedate", SqlDbType.DateTime, responsedate));
            myList.Add(Utility.CreateParam("@infodate", SqlDbType.DateTime, infodate));
            myList.Add(Utility.CreateParam("@enddate", SqlDbType.DateTime, enddate));
            myList.Add(Utility.CreateParam("@title", SqlDbType.NVarChar, 250, title));
            myList.Add(Utility.CreateParam("@description", SqlDbType.VarChar, 50, description));
            myList.Add(Utility.CreateParam("@problem_text", SqlDbType.Text, problem_text));
            myList.Add(Utility.CreateParam("@solution_text", SqlDbType.Text, solution_text));

            // The update result is kept here and returned only after the reports step, which runs
            // whatever this value is.
            int result = Utility.UpdateData("SUPPORT", myList.ToArray(), support_id);

            //------------------------------update reports ---------------------------
            myList = new List<SqlParameter>();
            myList.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            myList.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, fk_sub_project_id));
            // The hourly-rate argument is passed to the reports under the name
            // @fk_service_type_id, so the report column gets the support case's hourly rate id.
            myList.Add(Utility.CreateParam("@fk_service_type_id", SqlDbType.Int, fk_hourly_rate_id));

            //die betreffenden reports updaten
            Report.UpdateReportsFromSupport(support_id, myList.ToArray());

            //return support.update result
            return result;
        }

        /// <summary>
        /// Fills a radio list with priority types from SUPPORT_PRIORITY_TYPE, using
        /// priority_type_id and name as the two selected columns.
        /// </summary>
        public static void FillPriorityRadioButtonList(ref System.Web.UI.WebControls.RadioButtonList RadioButtonList)
        {
            Utility.FillRadioList(ref RadioButtonList, SQLHelper.SQL_Select("priority_type_id, name", "SUPPORT_PRIORITY_TYPE"));
        }
        /// <summary>
        /// Fills the drop-down with rows from SUPPORT_TYPE, using support_type_id and name as the
        /// two selected columns.
        /// </summary>
        public static void FillSupportDropDown(ref System.Web.UI.WebControls.DropDownList DropDown)
        {
            Utility.FillDropDown(ref DropDown, SQLHelper.SQL_Select("support_type_id, name", "SUPPORT_TYPE"));
        }
        /// <summary>
        /// Fills the drop-down with rows from SUPPORT_STATE_TYPE, using state_type_id and name as
        /// the two selected columns.
        /// </summary>
        public static void FillStatusDropDown(ref System.Web.UI.WebControls.DropDownList DropDown)
        {
            Utility.FillDropDown(ref DropDown, SQLHelper.SQL_Select("state_type_id, name", "SUPPORT_STATE_TYPE"));
        }
        /// <summary>
        /// Fills the area drop-down from SUPPORT_AREA. Its selected value is what a caller would
        /// pass as FilterValue to FillSubAreaDropDown.
        /// </summary>
        public static void FillAreaDropDown(ref System.Web.UI.WebControls.DropDownList DropDown)
        {
            Utility.FillDropDown(ref DropDown, SQLHelper.SQL_Select("area_id, name", "SUPPORT_AREA"));
        }
        /// <summary>
        /// Lists only the sub-areas of one area, ordered by name. FilterValue is converted with
        /// DB.ToInt32 before it goes into the WHERE clause. For example, "3" gives WHERE
        /// (fk_area_id = 3).
        /// </summary>
        public static void FillSubAreaDropDown(ref System.Web.UI.WebControls.DropDownList DropDown, string FilterValue)
        {
            Utility.FillDropDown(ref DropDown,
            string.Format(@"
                    SELECT sub_area_id, name
                    FROM {0}
                    WHERE (fk_area_id = {1})
                    ORDER BY name
                    ", "SUPPORT_SUB_AREA", DB.ToInt32(FilterValue) ), (object)0
            );
        }
        /// <summary>
        /// Lists contacts whose status is 1, leaving out contact_id 0. Usernames are upper-cased in
        /// the query and the list is ordered by the aliased username column.
        /// </summary>
        public static void FillCuContactDropDown(ref System.Web.UI.WebControls.DropDownList DropDown)
        {
            Utility.FillDropDown(ref DropDown, SQLHelper.SQL_Select("contact_id, UPPER(username) as 'username'", "CU_CONTACT", "(status = 1) AND (contact_id <> 0)", "username"), (object)0);
        }
    }
}
