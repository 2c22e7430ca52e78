/*
 * Inserts one row into the devLog table through DB.ExecuteNonQuery. Each row carries the fixed
 * area and user 'STAT', Hide 0 and the database server's current time. OutputManager and UtilStat
 * use it for progress and error messages.
 */
using System.Data.SqlClient;
using System.Web;

namespace Renmenex.StatisticUI
{
    public class DevLog
    {
        public static void Write(string className, string fileName, string attributes, string message)
        {

            string strSQL = @"INSERT INTO devLog ( Area, Class, [File], Attributes, [Value], [UId], Hide, date_Created )
							VALUES ( 'STAT', @aClasse, @aFile, @aAttributes, @aValue, 'STAT', 0, GETDATE() )";

            SqlParameter[] dbps = new SqlParameter[4];
            {
                dbps[0] = new SqlParameter("aClasse", className);
                dbps[1] = new SqlParameter("aFile", fileName);
                dbps[2] = new SqlParameter("aValue", message);
                dbps[3] = new SqlParameter("aAttributes", attributes);
            }

            DB.ExecuteNonQuery(strSQL, dbps);
        }
    }
}
