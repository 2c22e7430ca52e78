/*
 * Thin static wrappers over the Application Blocks SqlHelper that run stored procedures or text
 * commands against the Connection string from the DB base class. They return a DataSet, an open
 * SqlDataReader or the affected row count. The reader methods leave closing the reader, and with
 * it its connection, to the caller.
 */
namespace Renmenex.StatisticUI {
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

public class DBExt : DB {
    public static DataSet SpGetDataset(string spName, SqlParameter[] parameterValues) {
        return SqlHelper.ExecuteDataset(Connection, CommandType.StoredProcedure, spName, parameterValues);
    }

    public static DataSet SqlGetDataset(string sqlStatement, SqlParameter[] parameterValues) {
        return SqlHelper.ExecuteDataset(Connection, CommandType.Text, sqlStatement, parameterValues);
    }

    /// <summary>
    /// Only the connection string of this new SqlConnection is used; the connection object itself
    /// is never opened here.
    /// </summary>
    public static SqlDataReader SpGetReader(string spName, SqlParameter[] parameterValues) {
        SqlConnection conn = new SqlConnection(Connection);
        return SqlHelper.ExecuteReader(conn.ConnectionString, CommandType.StoredProcedure, spName, parameterValues);
    }

    public static SqlDataReader SqlGetReader(string sqlStatement, SqlParameter[] parameterValues) {
        return SqlHelper.ExecuteReader(Connection, CommandType.Text, sqlStatement, parameterValues);
    }

    public static int SpExecute(string spName, SqlParameter[] parameterValues) {
        return SqlHelper.ExecuteNonQuery(Connection, CommandType.StoredProcedure, spName, parameterValues);
    }
}
}
