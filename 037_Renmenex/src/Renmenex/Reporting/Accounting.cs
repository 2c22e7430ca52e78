/*
 * Starts and lists accounting runs. RunAccounting binds a customer, a project, an end date, an end
 * state and the value of Identity.ContactId to the stored procedure RunAccounting, then returns
 * the id the procedure writes into its output parameter. GetAccountings reads the stored
 * operations together with their project, customer and state names.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Renmenex.Reporting;
using Renmenex.ContentUpdate;


namespace Renmenex.Reporting
{
    public class Accounting
    {
        public static int RunAccounting(string kunden_id, string project_id, string dauerbis, string endstatus)
        {
            SqlParameter[] param = new SqlParameter[6];
            param[0] = new SqlParameter("@kunden_id", SqlDbType.Int);
            // The id strings go into Int parameters unchanged, and SqlClient converts them when
            // the command runs, so non-numeric text fails at execution.
            param[0].Value = kunden_id;
            param[1] = new SqlParameter("@projekt_id", SqlDbType.Int);
            param[1].Value = project_id;
            param[2] = new SqlParameter("@bisdatum", SqlDbType.DateTime);
            //Datum inklusive letzter Tag(deshalb 23:59:59)
            DateTime todate = DateTime.Parse(dauerbis);
            // 86399 seconds is 24 * 3600 - 1, so a date parsed to midnight becomes 23:59:59 of
            // that day; DateTime.Parse reads dauerbis in the current culture.
            todate = todate.AddSeconds(86399);
            param[2].Value = todate;
            param[3] = new SqlParameter("@endstatus", SqlDbType.Int);
            param[3].Value = endstatus;
            param[4] = new SqlParameter("@uid", SqlDbType.Int);
            param[4].Value = Identity.ContactId;
            param[5] = new SqlParameter("@AccountOperationId", SqlDbType.Int);
            param[5].Direction = ParameterDirection.Output;

            // The return value is ignored. If the procedure fails, RunStoredProcedure passes its
            // error on.
            SQLHelper.RunStoredProcedure("RunAccounting", param);

            // If the output parameter comes back unset, its value is DBNull, whose text is empty,
            // and Int32.Parse throws a FormatException.
            return Int32.Parse(param[5].Value.ToString());
        }

        public static DataSet GetAccountings()
        {
            // Inner joins leave out any operation whose customer, project or state row is missing,
            // and RTRIM removes the trailing space left when company_formation is empty.
            string SQL = @" SELECT     AccountingOperation.id, MAIN_PROJECT.project_name, RTRIM(NL_CONTACT.company + ' ' + NL_CONTACT.company_formation) AS company, 
                            AccountingOperation.todate, AccountingOperation.created, REPORT_STATE_TYPE.state_name
                            FROM         NL_CONTACT INNER JOIN
                            AccountingOperation ON NL_CONTACT.contact_id = AccountingOperation.customer_id INNER JOIN
                            MAIN_PROJECT ON AccountingOperation.project_id = MAIN_PROJECT.main_project_id INNER JOIN
                            REPORT_STATE_TYPE ON AccountingOperation.tostate = REPORT_STATE_TYPE.report_state_type_id";
            return SQLHelper.ExecuteDataset(SQL);
        }

    }//class Accounting
}//namespace
