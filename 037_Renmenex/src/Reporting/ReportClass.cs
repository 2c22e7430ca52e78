/*
 * Updates every REPORT row whose fk_support_id equals SupportID, setting the columns named by the
 * parameters ("@column" minus its first character). Returns ExecuteNonQuery's result, or 0 without
 * any query when SupportID is null.
 */
using System.Collections.Generic;
using System.Linq;

using Renmenex.Reporting;
using System.Data.SqlClient;

namespace Reporting
{
    public class ReportClass
    {
        public static int UpdateReportsFromSupport(object SupportID, SqlParameter[] param)
        {
            if (SupportID != null)
            {
                List<string> insertFields = new List<string>();

                foreach (SqlParameter p in param)
                {
                    insertFields.Add(p.ParameterName.Substring(1));
                }

                string sql = SQLHelper.SQL_Update("REPORT", insertFields.ToArray(), "fk_support_id=@support_id_filter");

                List<SqlParameter> allParams = new List<SqlParameter>(param);
                allParams.Add(new SqlParameter("@support_id_filter", SupportID));

                return SQLHelper.ExecuteNonQuery(sql, allParams.ToArray());
            }
            else
                return 0;
        }
    }
}
