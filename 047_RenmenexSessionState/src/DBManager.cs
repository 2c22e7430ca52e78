/*
 * Hands out cached SqlConnection objects for four databases, reading their connection strings from
 * the appSettings keys DSN, MarketDataDSN, ChartDSN and DSNLive. Each getter creates its
 * connection on the first call and stores it in its field. On every call it opens the connection
 * if its state is anything other than Open. Callers therefore share one instance per field, and a
 * connection a caller has closed is opened again by the next call.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;

namespace Renmenex.SessionState
{
    /// <summary>
    /// Zentrale Klasse zur Behandlung der DB-Connection
    /// </summary>
    public class DBManager
    {
        /// <summary>
        /// Each database has one connection per process (the Renmenex-DB one per thread), held in a
        /// static field and handed to every caller.
        /// </summary>
        [ThreadStatic]
        private static SqlConnection _connection;
        /// <summary>
        /// Unlike the ThreadStatic field above, this field and the next two are plain statics, so
        /// all threads receive the same instance.
        /// </summary>
        private static SqlConnection _connectionChart;
        private static SqlConnection _connectionMarket;
        // Live Datenbank
        private static SqlConnection _connectionLive;
        // Verbindung zur Renmenex-DB
        public static SqlConnection GetConnection()
        {
            // Because the field is ThreadStatic, this check is made per thread, and each thread
            // creates its own connection on its first call.
            if (_connection == null)
            {
                try
                {
                    // The appSetting value is passed on with "; " appended.
                    string ConnectionString = ConfigurationSettings.AppSettings.Get("DSN") + "; ";
                    _connection = new SqlConnection(ConnectionString);
                }
                catch (Exception)
                {
                }
            }

            // This runs for cached connections too, so a connection closed elsewhere is reopened
            // before it is returned.
            if (_connection.State != ConnectionState.Open) _connection.Open();
            return _connection;
        }
        // Verbindung zur Renmenex-Marketdata-DB
        public static SqlConnection GetMarketDataConnection()
        {
            if (_connectionMarket == null)
            {
                try
                {
                    string ConnectionString = ConfigurationSettings.AppSettings.Get("MarketDataDSN") + "; ";
                    _connectionMarket = new SqlConnection(ConnectionString);
                }
                catch (Exception)
                {
                }
            }

            if (_connectionMarket.State != ConnectionState.Open) _connectionMarket.Open();
            return _connectionMarket;
        }
        // Verbindung zur Renmenex-Chart-DB
        public static SqlConnection GetChartConnection()
        {
            if (_connectionChart == null)
            {
                try
                {
                    string ConnectionString = ConfigurationSettings.AppSettings.Get("ChartDSN") + "; ";
                    _connectionChart = new SqlConnection(ConnectionString);
                }
                catch (Exception)
                {
                }
            }

            if (_connectionChart.State != ConnectionState.Open) _connectionChart.Open();
            return _connectionChart;
        }
        // Verbindung zur Renmenex-Live-DB
        public static SqlConnection GetLiveConnection()
        {
            if (_connectionLive == null)
            {
                try
                {
                    string ConnectionString = ConfigurationSettings.AppSettings.Get("DSNLive") + "; ";
                    _connectionLive = new SqlConnection(ConnectionString);
                }
                catch (Exception)
                {
                }
            }

            if (_connectionLive.State != ConnectionState.Open) _connectionLive.Open();
            return _connectionLive;
        }
    }
}
