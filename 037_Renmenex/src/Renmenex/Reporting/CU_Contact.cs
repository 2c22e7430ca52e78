/*
 * Represents one row of CU_CONTACT. The parameterless constructor gives an empty object, while the
 * int constructor reads the row for that id through SQLHelper and copies four columns into the
 * properties. A static helper fills a DropDownList with contacts that are active and have a
 * reporting role, either all of them or only the given id.
 */
using System;
using System.Web.UI.WebControls;
using System.Data.SqlClient;

namespace Renmenex.Reporting
{
    public class CU_Contact
    {

        #region Private Memebers

        int mContactID;
        int mRoleID;
        int mReportRoleID;
        string mUserName;

        #endregion

        #region Public Memebers

        public int ContactID
        { get { return mContactID; } set { mContactID = value; } }

        public int RoleID
        { get { return mRoleID; } set { mRoleID = value; } }

        public int ReportRoleID
        { get { return mReportRoleID; } set { mReportRoleID = value; } }
        
        public string UserName
        { get { return mUserName; } set { mUserName = value; } }

        #endregion

        #region Constructor

        public CU_Contact() { }


        /// <summary>
        /// When no row has the given id, the properties keep their defaults (0 and null). Only the
        /// first returned row is read.
        /// </summary>
        public CU_Contact(int ContactID)
        {

            string strSQL = SQLHelper.SQL_Select("*", "CU_CONTACT",
                                                   String.Format("contact_id = {0}", ContactID));


            SqlDataReader rdr = SQLHelper.GetSingleResult(strSQL);
            if (rdr.HasRows)
            {
                rdr.Read();
                this.ContactID = DB.ToInt32(rdr["contact_id"]);
                this.RoleID = DB.ToInt32(rdr["role_id"]);
                this.ReportRoleID = DB.ToInt32(rdr["report_role_id"]);
                this.UserName = DB.ToString(rdr["username"]);
            }
            rdr.Close();
        }

        #endregion

        /// <summary>
        /// A null FilterValue lists every active reporting contact except id 0, with usernames
        /// upper-cased and sorted. Any other value goes through Convert.ToInt32, so a non-numeric
        /// string throws, and only rows with that contact id are listed.
        /// </summary>
        public static void FillCU_ContactDropDown(ref DropDownList DropDown, object FilterValue)
        {
            if (FilterValue == null)
                Utility.FillDropDown(ref DropDown, string.Format(
                          @"SELECT contact_id, UPPER(username) as 'username' 
                          FROM {0}
                          WHERE(status = 1) AND (contact_id <> 0) and reporting_role > 0
                          ORDER BY username", "CU_CONTACT"));
            else
                Utility.FillDropDown(ref DropDown, string.Format(
                         @"SELECT contact_id, UPPER(username) as 'username' 
                          FROM {0}
                          WHERE (contact_id={1}) AND(status = 1) and reporting_role > 0
                          ORDER BY username", "CU_CONTACT", Convert.ToInt32(FilterValue)));
             
        }
    }
}
