/*
 * A static data-access helper that hands every query to SqlHelper together with a connection
 * string read from the DSN app setting. The overloads differ only in the command type they pass
 * (stored procedure or text) and in what they return: a DataSet, a SqlDataReader, a scalar, or a
 * row count. The Add*Parameter helpers build typed SqlParameters on a caller's SqlCommand, turning
 * null input, and also empty input for strings, into DBNull so the database receives NULL.
 */
using System;
using System.Configuration;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.StatisticUI
{
    public class DB
    {
        public DB()
        { }

        public static string Connection
        {
            get
            {
                // Read again on every access. A missing DSN key yields only "; ", because
                // concatenating null gives an empty string.
                return ConfigurationManager.AppSettings["DSN"]
                            + "; ";
            }
        }

        /// <summary>
        /// Runs spName as a stored procedure. Compare the three-argument overload below, which runs
        /// its text as a plain SQL command.
        /// </summary>
        public static System.Data.DataSet GetDataset(string spName, System.Data.SqlClient.SqlParameter[] parameterValues)
        {
            return SqlHelper.ExecuteDataset(Connection, System.Data.CommandType.StoredProcedure, spName, parameterValues);
        }

        /// <summary>
        /// Always uses CommandType.Text. The bool only separates this signature from the
        /// stored-procedure overload above, which has the same other argument types.
        /// </summary>
        public static System.Data.DataSet GetDataset(string SqlCommand, bool isTextCommand, System.Data.SqlClient.SqlParameter[] parameterValues)
        {
            return SqlHelper.ExecuteDataset(Connection, System.Data.CommandType.Text, SqlCommand, parameterValues);
        }

        public static System.Data.DataSet GetDataset(string sqlString)
        {
            return SqlHelper.ExecuteDataset(Connection, System.Data.CommandType.Text, sqlString);
        }

        /// <summary>
        /// The caller owns the returned reader and has to close it to release the connection. A
        /// single-argument call binds here and not to the params overload further down.
        /// </summary>
        public static System.Data.SqlClient.SqlDataReader GetReader(string sqlString)
        {
            return SqlHelper.ExecuteReader(Connection, System.Data.CommandType.Text, sqlString);
        }

        public static System.Data.DataSet ExecuteDataset(string cmdText, System.Data.SqlClient.SqlParameter[] spParams)
        {
            return SqlHelper.ExecuteDataset(Connection, System.Data.CommandType.Text, cmdText, spParams);

        }

        public static void ExecuteNonQuery(string cmdText, System.Data.SqlClient.SqlParameter[] spParams)
        {
            SqlHelper.ExecuteNonQuery(Connection, System.Data.CommandType.Text, cmdText, spParams);

        }

        public static System.Data.SqlClient.SqlDataReader ExecuteReader(string cmdText, System.Data.SqlClient.SqlParameter[] spParams)
        {
            return SqlHelper.ExecuteReader(Connection, System.Data.CommandType.Text, cmdText, spParams);

        }

        public static string ExecuteScalar(string cmdText, System.Data.SqlClient.SqlParameter[] spParams)
        {
            object result = SqlHelper.ExecuteScalar(Connection, System.Data.CommandType.Text, cmdText, spParams);
            // SqlHelper gives null when the query returns no rows and DBNull when the first column
            // is SQL NULL. Both come back as an empty string, so callers cannot tell them apart
            // from a real empty value.
            if (result != null && !Convert.IsDBNull(result))
                return result.ToString();
            else
                return string.Empty;
        }

        /// <summary>
        /// Same null and DBNull handling as ExecuteScalar, but spName is run as a stored procedure.
        /// </summary>
        public static string ExecuteScalarSP(string spName, System.Data.SqlClient.SqlParameter[] spParams)
        {
            object result = SqlHelper.ExecuteScalar(Connection, System.Data.CommandType.StoredProcedure, spName, spParams);
            if (result != null && !Convert.IsDBNull(result))
                return result.ToString();
            else
                return string.Empty;
        }

        /// <summary>
        /// SqlHelper matches the values to the stored procedure's parameters by position, so their
        /// order must follow the procedure's declaration.
        /// </summary>
        public static System.Data.SqlClient.SqlDataReader GetReader(string spName, params object[] parameterValues)
        {
            return SqlHelper.ExecuteReader(Connection, spName, parameterValues);
        }

        public static object GetScalar(string sqlString)
        {
            return SqlHelper.ExecuteScalar(Connection, System.Data.CommandType.Text, sqlString);
        }

        public static int Execute(string sqlString)
        {
            return SqlHelper.ExecuteNonQuery(Connection, System.Data.CommandType.Text, sqlString);
        }

        /// <summary>
        /// The stored-procedure overload. CreateNewStat and btnGenerate_Click in StartStats use it
        /// for their udsp_ procedures, and output parameters in the array can be read after the
        /// call.
        /// </summary>
        public static int Execute(string spName, System.Data.SqlClient.SqlParameter[] parameterValues)
        {
            return SqlHelper.ExecuteNonQuery(Connection, System.Data.CommandType.StoredProcedure, spName, parameterValues);
        }

        /// <summary>
        /// Runs as text whatever the bool holds; the flag only picks this overload.
        /// </summary>
        public static int Execute(string sqlStatement, bool isTextCommand, System.Data.SqlClient.SqlParameter[] parameterValues)
        {
            return SqlHelper.ExecuteNonQuery(Connection, System.Data.CommandType.Text, sqlStatement, parameterValues);
        }

        public static void CloseConnection(System.Data.SqlClient.SqlConnection conn)
        {
            // Only an open connection is closed, so a null or already closed connection passes
            // through without error.
            if (conn != null && conn.State == System.Data.ConnectionState.Open)
            {
                conn.Close();
            }
        }


        public static void AddStringParameter(System.Data.SqlClient.SqlCommand cmd, string parameterName, string value)
        {
            System.Data.SqlClient.SqlParameter param = new System.Data.SqlClient.SqlParameter();
            param.ParameterName = parameterName;
            param.DbType = System.Data.DbType.String;

            // Both null and "" become DBNull, so this helper can never store an empty string.
            if (string.IsNullOrEmpty(value))
            {
                param.Value = Convert.DBNull;
            }
            else
            {
                param.Value = value;
            }

            cmd.Parameters.Add(param);
        }

        public static void AddInt32Parameter(System.Data.SqlClient.SqlCommand cmd, string parameterName, int? value)
        {
            System.Data.SqlClient.SqlParameter param = new System.Data.SqlClient.SqlParameter();
            param.ParameterName = parameterName;
            param.DbType = System.Data.DbType.Int32;

            // A null int? becomes DBNull; any other value, 0 included, is sent as is.
            if (value == null)
            {
                param.Value = Convert.DBNull;
            }
            else
            {
                param.Value = value.Value;
            }

            cmd.Parameters.Add(param);
        }


        public static void AddDateTimeParameter(System.Data.SqlClient.SqlCommand cmd, string parameterName, DateTime? value)
        {
            System.Data.SqlClient.SqlParameter param = new System.Data.SqlClient.SqlParameter();
            param.ParameterName = parameterName;
            param.DbType = System.Data.DbType.DateTime;

            if (value == null)
            {
                param.Value = Convert.DBNull;
            }
            else
            {
                param.Value = value.Value;
            }

            cmd.Parameters.Add(param);
        }
    }
}
