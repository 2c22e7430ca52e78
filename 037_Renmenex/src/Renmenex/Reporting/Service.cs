/*
 * Represents one HOURLY_RATE row, a rate for a service type on a main project; the constructor
 * loads it by hourly_rate_id and maps the row onto the properties. Static Insert and Update build
 * typed SqlParameter lists and pass them, with the table name, to Utility, returning Utility's int
 * result. Two overloads fill a DropDownList with service types, either from SERVICE_TYPE alone or
 * through the rates attached to projects.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Data;
using System.Data.SqlClient;

using Renmenex.Reporting;
using System.Web.UI.WebControls;

namespace Renmenex.Reporting
{
    [Serializable]
    public class Service
    {

        #region Private Memebers

        int mServiceTypeID;
        int mMainProjectID;
        /// <summary>
        /// Holds hourly_rate_id, the key of the rate row, not a SERVICE_TYPE id; ServiceTypeID
        /// carries that.
        /// </summary>
        int mServiceID;
        float mRate;
        bool mActive;

        #endregion

        #region Public Memebers

        public int ServiceTypeID
        { get { return mServiceTypeID; } set { mServiceTypeID = value; } }

        public int MainProjectID
        { get { return mMainProjectID; } set { mMainProjectID = value; } }

        public int ServiceID
        { get { return mServiceID; } set { mServiceID = value; } }

        public float Rate
        { get { return mRate; } set { mRate = value; } }

        public bool Active
        { get { return mActive; } set { mActive = value; } }

        #endregion

        #region Constructor

        /// <summary>
        /// ServiceID goes through Convert.ToInt32, so a numeric string or a boxed number works and
        /// a non-numeric string throws. If no row matches, every property keeps its default (0, 0f,
        /// false).
        /// </summary>
        public Service(object ServiceID)
        {

            string strSQL = SQLHelper.SQL_Select("*", "HOURLY_RATE",
                                                   String.Format("hourly_rate_id = {0}", Convert.ToInt32(ServiceID)));


            using (SqlDataReader rdr = SQLHelper.ExecuteReader(strSQL))
            {
                if (rdr.HasRows)
                {
                    rdr.Read();
                    this.ServiceID = DB.ToInt32(rdr["hourly_rate_id"]);
                    this.ServiceTypeID = DB.ToInt32(rdr["fk_service_type_id"]);
                    this.MainProjectID = DB.ToInt32(rdr["fk_main_project_id"]);
                    this.Rate = DB.ToFloat(rdr["rate"]);
                    this.Active = DB.ToBoolean(rdr["active"]);
                }
                rdr.Close();
            }
        }

        #endregion

        #region SQL

        /// <summary>
        /// The parameter names match HOURLY_RATE columns. Rate is sent as Money even though the
        /// property is a float, and each argument is passed as given.
        /// </summary>
        public static int Insert(object service_type_id, object rate, object active, object main_project_id, object createddate, object createduid)
        {
            List<SqlParameter> param = new List<SqlParameter>();

            param.Add(Utility.CreateParam("@fk_service_type_id", SqlDbType.Int, service_type_id));
            param.Add(Utility.CreateParam("@rate", SqlDbType.Money, rate));
            param.Add(Utility.CreateParam("@active", SqlDbType.Bit, active));
            param.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, main_project_id));
            param.Add(Utility.CreateParam("@created", SqlDbType.DateTime, createddate));
            param.Add(Utility.CreateParam("@created_uid", SqlDbType.Int, createduid));

            return Utility.InsertData("HOURLY_RATE", param.ToArray());
        }

        /// <summary>
        /// Unlike Insert, no main-project parameter is sent. The row is chosen by hourly_rate_id,
        /// which Utility.UpdateData receives separately from the column parameters.
        /// </summary>
        public static int Update(object hourly_rate_id, object service_type_id, object rate, object active, object modifieddate, object modifieduid)
        {
            List<SqlParameter> param = new List<SqlParameter>();

            param.Add(Utility.CreateParam("@fk_service_type_id", SqlDbType.Int, service_type_id));
            param.Add(Utility.CreateParam("@rate", SqlDbType.Money, rate));
            param.Add(Utility.CreateParam("@active", SqlDbType.Bit, active));
            param.Add(Utility.CreateParam("@modified", SqlDbType.DateTime, modifieddate));
            param.Add(Utility.CreateParam("@modified_uid", SqlDbType.Int, modifieduid));

            return Utility.UpdateData("HOURLY_RATE", param.ToArray(), hourly_rate_id);
        }

        #endregion

        #region DropDowns

        /// <summary>
        /// Lists only active service types, sorted by name, with no project filter.
        /// </summary>
        public static void FillServiceDropDown(ref DropDownList DropDown)
        {
            string SQL = @" SELECT     service_type_id, service_name
                            FROM         SERVICE_TYPE
                            WHERE     (active = 1) order by service_name";
            Utility.FillDropDown(ref DropDown, SQL);
        }
        
        /// <summary>
        /// With a FilterValue, which must convert to int, the list holds the service types that
        /// have a rate row on that main project, with no active filter or ordering. With null, it
        /// holds active service types reached through HOURLY_RATE, one entry per matching rate row.
        /// </summary>
        public static void FillServiceDropDown(ref System.Web.UI.WebControls.DropDownList DropDown, object FilterValue)
        {
            if (FilterValue != null)
                Utility.FillDropDown(ref DropDown, string.Format(
                @"
                SELECT  {1}.service_type_id, {1}.service_name
                FROM    {0} LEFT OUTER JOIN
                        {1} ON {0}.fk_service_type_id = {1}.service_type_id
                WHERE     ({0}.fk_main_project_id = {2})
                ", "HOURLY_RATE", "SERVICE_TYPE", Convert.ToInt32(FilterValue)));
            else
                Utility.FillDropDown(ref DropDown, string.Format(
                @"
                SELECT  {1}.service_type_id, {1}.service_name
                FROM    {0} LEFT OUTER JOIN
                        {1} ON {0}.fk_service_type_id = {1}.service_type_id where service_type.active=1
                ", "HOURLY_RATE", "SERVICE_TYPE"));

        }

        #endregion

    }
}
