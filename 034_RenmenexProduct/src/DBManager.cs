/*
 * Keeps one SQL Server connection per thread. The connection is built on first use from the DSN
 * app setting, and each call opens it if it is not already open. Model code can therefore close it
 * after every command and ask for it again later on the same thread.
 */
using System;
using System.Data.SqlClient;
using System.Configuration;
using System.Data;

namespace Renmenex.Product
{
    ///<summary>
    /// Summary description for DBManager
    ///</summary>
    public class DBManager
    {
        [ThreadStatic]
        private static SqlConnection _connection;

        public static SqlConnection GetConnection()
        {
            if (_connection == null)
            {
                try
                {
                    string connectionstring = ConfigurationManager.AppSettings["DSN"] + "; ";
                    _connection = new SqlConnection(connectionstring);
                }
                catch (Exception)
                {

                }
            }

            if (_connection.State != ConnectionState.Open)
                _connection.Open();

            return _connection;
        }
    }
}
