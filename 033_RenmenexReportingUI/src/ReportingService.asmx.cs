/*
 * Serves the reporting pages' script calls. It validates dates and times by handing the work to
 * Utility, and it returns the elapsed time between two times or a date joined to the current time.
 * It fills autocomplete lists from NL_CONTACT and MAIN_PROJECT through parameterised SQLHelper
 * queries, and it inserts user settings and contacts through Utility.InsertData. GetProjectList
 * reads the session keys reportStartDate and reportSelectedCompany, so these should be set before
 * it is called. Most arguments arrive as object and are turned into strings with ToString, so a
 * null argument throws NullReferenceException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Services;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.SqlClient;
using System.Web.Script.Serialization;

namespace Renmenex.Reporting.UI
{
    /// <summary>
    /// Summary description for ReportingService
    /// </summary>
    [WebService(Namespace = "http://tempuri.org/")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    [System.Web.Script.Services.ScriptService]
    [System.ComponentModel.ToolboxItem(false)]
    public class ReportingService : System.Web.Services.WebService
    {
        /// <summary>
        /// Returns the date part of the argument followed by a space and the server's current short
        /// time. Any time part in the argument is dropped.
        /// </summary>
        [WebMethod]
        public string GetCurrentDateTime(object datetime)
        {
            string ret;
            string timeText;

            // DateTime.Parse uses the current culture and throws FormatException when the text
            // cannot be parsed.
            DateTime date = DateTime.Parse(datetime.ToString());
            ret = date.ToShortDateString();
            timeText = DateTime.Now.ToShortTimeString();

            return ret + " " + timeText;
        }

        [WebMethod]
        public string ValidateDate(object datetime)
        {
            return Utility.ValidateDate(datetime.ToString());
        }

        [WebMethod]
        public string ValidateDuration(object fromtime, object totime)
        {
            return Utility.ValidateDuration(fromtime.ToString(), totime.ToString());
        }

        /// <summary>
        /// Unlike the other validators, CompareDates passes the raw objects on unchanged.
        /// </summary>
        [WebMethod]
        public string CompareDates(object fromdate, object todate)
        {
            return Utility.CompareDates(fromdate, todate);
        }

        //Ajax Call

        /// <summary>
        /// Validate the Time string
        /// </summary>
        /// <param name="time">Time String</param>
        /// <returns>Time String</returns>
        [WebMethod]
        public string ValidateTime(object time)
        {
            return Utility.ValidateTime(time.ToString());
        }

        /// <summary>
        /// Converts both times with DB.ConvertTimeToInt and returns their difference formatted by
        /// DB.ConvertIntToTime. The result is an empty string when the input is missing or in the
        /// wrong order.
        /// </summary>
        [WebMethod]
        public string GetTotalTime(object start_time, object end_time)
        {
            int start = DB.ConvertTimeToInt(start_time.ToString());
            int end = DB.ConvertTimeToInt(end_time.ToString());
            string ret = string.Empty;
            // A converted value of 0 on either side counts as missing, so the method returns an
            // empty string without doing any arithmetic.
            if (start == 0 || end == 0)
            {
                ret = string.Empty;
            }
            else
            {
                try
                {
                    // An end earlier than the start throws on purpose. The catch then turns it,
                    // and any failure inside ConvertIntToTime, into an empty string.
                    if (start > end && end >= 0)
                        throw new Exception();

                    ret = DB.ConvertIntToTime(end - start);
                }
                catch
                {
                    ret = string.Empty;
                }
            }
            return ret;
        }

        /// <summary>
        /// Session access needs EnableSession. This method does not read the session itself,
        /// though.
        /// </summary>
        [WebMethod(EnableSession = true)]
        public string[] GetCompanyList(string prefixText)
        {
            List<String> CompanyList = new List<string>();
            string sql;
            SqlDataReader myReader;

            // A prefix that is empty or only whitespace returns an empty array and skips the
            // query. A null prefix throws at Trim.
            if (prefixText.Trim().Length > 0)
            {
                 // Keeps only companies of contact type 2 that have at least one MAIN_PROJECT row
                 // pointing at them.
                 sql = @"fk_contacttype_id=2 AND company LIKE @company";

                 //pick out only company where projects are created 

                 sql += @"  AND ((SELECT COUNT(main_project_id) AS project_count FROM dbo.MAIN_PROJECT WHERE (fk_company_id = NL_CONTACT.IDENTITYCOL)) > 0)";

                 // The trailing % turns LIKE into a prefix match. For example "Ab" becomes "Ab%".
                 // A % or _ typed inside the prefix also acts as a wildcard.
                 List<SqlParameter> _params = new List<SqlParameter>();
                 _params.Add(Utility.CreateParam("@company", SqlDbType.NVarChar, 50, prefixText.Trim() + "%"));

                 string query = SQLHelper.SQL_Select("company", "NL_CONTACT",
                                                        sql, "company");
                 // The using block disposes the reader. Names are added in the order the query
                 // returns them.
                 using (myReader = SQLHelper.ExecuteReader(query, _params.ToArray()))
                 {
                     while (myReader.Read())
                     {
                         CompanyList.Add(myReader["company"].ToString());
                     }
                     myReader.Close();
                 }

            }
            return CompanyList.ToArray();
        }

        /// <summary>
        /// Project autocomplete. It lists projects whose name starts with the prefix, that are
        /// active on the session's report start date, and that have at least one SUB_PROJECT.
        /// </summary>
        [WebMethod(EnableSession = true)]
        public string[] GetProjectList(string prefixText)
        {
            List<String> ProjectList = new List<string>();          
            SqlDataReader myReader;

            if (prefixText.Trim().Length > 0)
            {
                string query = "";

                List<SqlParameter> _params = new List<SqlParameter>();
                // Only the emptiness check trims the prefix. The LIKE pattern uses prefixText
                // exactly as received.
                _params.Add(Utility.CreateParam("@project_name", SqlDbType.VarChar, 50, prefixText + "%"));
                _params.Add(Utility.CreateParam("@reportdate", SqlDbType.SmallDateTime, Session["reportStartDate"]));

                // A selected company id above 0 adds a company filter. A missing or non-positive
                // value searches all companies.
                if (DB.ToInt32(Session["reportSelectedCompany"]) > 0)
                {
                    _params.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, Session["reportSelectedCompany"]));

                    string filter = @"fk_company_id = @fk_company_id AND project_name LIKE @project_name ";

                    // The date window is inclusive at both ends and is ignored when either bound
                    // is NULL. A report date equal to enddate still matches.
                    filter += @" AND (startdate IS NULL OR enddate IS NULL OR (@reportdate >= startdate AND @reportdate <= enddate)) AND 
                          ((SELECT COUNT(sub_project_id) AS sub_project_count FROM dbo.SUB_PROJECT WHERE (fk_main_project_id = MAIN_PROJECT.IDENTITYCOL)) > 0)";

                     query = SQLHelper.SQL_Select("project_name", "MAIN_PROJECT",
                                                            filter, "project_name");
                }
                else
                {
               
                    string filter = @"project_name LIKE @project_name  ";

                    filter += @" AND (startdate IS NULL OR enddate IS NULL OR (@reportdate >= startdate AND @reportdate <= enddate)) AND 
                          ((SELECT COUNT(sub_project_id) AS sub_project_count FROM dbo.SUB_PROJECT WHERE (fk_main_project_id = MAIN_PROJECT.IDENTITYCOL)) > 0)";

                    query = SQLHelper.SQL_Select("project_name", "MAIN_PROJECT",
                                                            filter, "project_name");
                }

                
                using (myReader = SQLHelper.ExecuteReader(query, _params.ToArray()))
                {
                    while (myReader.Read())
                    {
                        ProjectList.Add(myReader["project_name"].ToString());
                    }
                    myReader.Close();
                }

            }
            return ProjectList.ToArray();
        }

        /// <summary>
        /// Stores one control value for a contact and page in CU_USER_SETTINGS, then echoes
        /// "control_id/value". For example, control "ddlYear" with value 3 returns "ddlYear/3". The
        /// value is bound as Int.
        /// </summary>
        [WebMethod]
        public string AddUserSetting(object cu_contact_id, object page_id, object control_id, object control_type, object value)
        {

            List<SqlParameter> _params = new List<SqlParameter>();

            _params.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, cu_contact_id));
            _params.Add(Utility.CreateParam("@page_id", SqlDbType.VarChar, 50, page_id));
            _params.Add(Utility.CreateParam("@control_id", SqlDbType.VarChar, 50, control_id));
            _params.Add(Utility.CreateParam("@control_type", SqlDbType.VarChar, 50, control_type));
            _params.Add(Utility.CreateParam("@value", SqlDbType.Int, value));

            int id = Utility.InsertData("CU_USER_SETTINGS", _params.ToArray());

            return control_id.ToString() + "/" +  value.ToString();
        }

        /// <summary>
        /// Creates a contact and links it under the given company. Returns the new contact id as a
        /// string.
        /// </summary>
        [WebMethod]
        public string AddContactPerson(object company_id, object company_name, object title, object surname, object firstname, object address, object plz, object ort, object email, object phone)
        {
            string strRet = "";

            List<SqlParameter> _params = new List<SqlParameter>();          

            _params.Add(Utility.CreateParam("@company", SqlDbType.NVarChar, 50, company_name));
            _params.Add(Utility.CreateParam("@fk_title_id", SqlDbType.Int, title));
            _params.Add(Utility.CreateParam("@surname", SqlDbType.NVarChar, 50, surname));
            _params.Add(Utility.CreateParam("@firstname", SqlDbType.NVarChar, 50, firstname));
            _params.Add(Utility.CreateParam("@address_1", SqlDbType.NVarChar, 50, address));
            _params.Add(Utility.CreateParam("@postalcode", SqlDbType.NVarChar, 20, plz));
            _params.Add(Utility.CreateParam("@city", SqlDbType.NVarChar, 50, ort));
            _params.Add(Utility.CreateParam("@email", SqlDbType.NVarChar, 128, email));
            _params.Add(Utility.CreateParam("@phone", SqlDbType.NVarChar, 25, phone));

            int id = Utility.InsertData("NL_CONTACT", _params.ToArray());
            strRet = id.ToString();

            // The relation insert must come second, because the child id is the identity returned
            // by the NL_CONTACT insert.
            _params = new List<SqlParameter>();
            _params.Add(Utility.CreateParam("@parent_contact_id", SqlDbType.Int, company_id));
            _params.Add(Utility.CreateParam("@child_contact_id", SqlDbType.Int, id));
            Utility.InsertData("NL_RELATION", _params.ToArray());

            return strRet;
        }

        /// <summary>
        /// Like GetCompanyList, but with no project requirement. It leaves out contacts whose
        /// status id is 99.
        /// </summary>
        [WebMethod(EnableSession = true)]
        public string[] GetCompanyListAll(string prefixText)
        {
            List<String> CompanyList = new List<string>();
            SqlDataReader myReader;

            if (prefixText.Trim().Length > 0)
            {
                List<SqlParameter> _params = new List<SqlParameter>();
                _params.Add(Utility.CreateParam("@company", SqlDbType.NVarChar, 50, prefixText.Trim() + "%"));

                string query = SQLHelper.SQL_Select("company", "NL_CONTACT",
                                                       "fk_contactstatus_id <> 99 and fk_contacttype_id=2 AND company LIKE @company", "company");
                using (myReader = SQLHelper.ExecuteReader(query, _params.ToArray()))
                {
                    while (myReader.Read())
                    {
                        CompanyList.Add(myReader["company"].ToString());
                    }
                    myReader.Close();
                }

            }
            return CompanyList.ToArray();
        }

        /// <summary>
        /// Has no WebMethod attribute, so it is not exposed as a service operation. It returns an
        /// empty string when either input is empty.
        /// </summary>
        public string GetTotalAmount(object quantity, object amount)
        {
            string ret = "";

            if (quantity.ToString() != "" && amount.ToString() != "")
            {
                // Quantity must parse as int and amount as double, otherwise Parse throws. For
                // example, 3 × 1234.5 = 3703.5 gives "3,703.50" (separators follow the current
                // culture).
                ret = (int.Parse(quantity.ToString()) * double.Parse(amount.ToString())).ToString("###,##0.00");
            }
            return ret;
        }
    }
}
