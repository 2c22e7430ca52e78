/*
 * Runs stored procedures and plain SQL text against the database named by the DSN application
 * setting, and writes diagnostic rows to the devLog table. Each DatabaseHelper call opens its own
 * SqlConnection from DSN, passes it to the Application Blocks SqlHelper and disposes it on return,
 * so calls share no connection. DevlogWs uses the same DSN but swallows every error, so a failed
 * log write never reaches its caller.
 */
using System;
using System.Data;
using System.Configuration;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.ContentUpdate.WebServices.Voting
{
    public class DatabaseHelper
    {

        /// <summary>
        /// Read from the appSettings section on every access rather than stored, so each new
        /// connection uses the current configuration value.
        /// </summary>
        public static string DSN
        {
            get { return ConfigurationManager.AppSettings["DSN"]; }
        }

        /// <summary>
        /// The DataSet is filled before the using block disposes the connection, and a DataSet
        /// keeps its rows without a live connection, so callers can read it afterwards.
        /// </summary>
        public static DataSet ExecQuery(string storeprocName, params SqlParameter[] sqlParams)
        {
            using (SqlConnection conn = new SqlConnection(DSN))
            {
                return SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, storeprocName, sqlParams);
            }
        }

        public static void ExecNonQuery(string storeprocName, params SqlParameter[] sqlParams)
        {
            using (SqlConnection conn = new SqlConnection(DSN))
            {
                SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, storeprocName, sqlParams);
            }
        }

        public static object ExecScalar(string storeprocName, params SqlParameter[] sqlParams)
        {
            using (SqlConnection conn = new SqlConnection(DSN))
            {
                return SqlHelper.ExecuteScalar(conn, CommandType.StoredProcedure, storeprocName, sqlParams);
            }
        }

        /// <summary>
        /// Runs sql as a plain text command rather than a stored procedure, so a string holding
        /// several statements goes to the server as one batch.
        /// </summary>
        public static void ExecNonQuery(string sql)
        {
            using (SqlConnection conn = new SqlConnection(DSN))
            {
                SqlHelper.ExecuteNonQuery(conn, CommandType.Text, sql);
            }
        }
    }

    public class DevlogWs {
        public static void Write(string message)
        {
            try
            {
                string sqlText = @"INSERT INTO devLog ( Area, Class, [File], Attributes, [Value], [UId], Hide, date_Created )
                            VALUES ( 'WFLOG', @aClasse, @aFile, @aAttributes, @aValue, 'STAT', 0, GETDATE() );";

                SqlParameter[] sqlParams = {
                    new SqlParameter("aClasse", "Vote/WebService"),
                    new SqlParameter("aFile", "Vote.asmx.cs"),
                    new SqlParameter("aValue", string.Format("[{1:hh:mm:ss}] {0}", message, DateTime.Now)),
                    new SqlParameter("aAttributes", "")
                };

                using (SqlConnection conn = new SqlConnection(DatabaseHelper.DSN))
                {
                    SqlHelper.ExecuteNonQuery(conn, CommandType.Text, sqlText, sqlParams);
                }
            }
            catch {
                
            }
        }
    }
}
