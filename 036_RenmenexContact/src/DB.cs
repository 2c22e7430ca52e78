/*
 * Static data-access helpers over SQL Server. Connection strings come from the DSN and
 * LabellingDSN app settings and are cached in static fields the first time they are read. Every
 * query method passes Connection either to a new connection or to SqlHelper from
 * Microsoft.ApplicationBlocks.Data. SQLConnection is the exception: it hands out one shared
 * connection that is opened lazily. Most methods wrap their call in the same loop of up to four
 * attempts, where any exception sets the retry flag and success ends the loop. When all attempts
 * fail, Execute(string) and ExecuteNonQuery rethrow, while the others return the DataSet made up
 * front, -1, 0, null or an empty string.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Threading;

namespace Renmenex.Contact
{

	public class DB
	{
		/// <summary>
		/// Set on the first read of Connection and never reset, so it keeps the value it had at
		/// first use for the lifetime of the process.
		/// </summary>
		private static string _dbConnection = null;
		private static string _statsDbConnection = null;
		/// <summary>
		/// Backing instance for SQLConnection; every caller of that property receives this same
		/// object.
		/// </summary>
		private static System.Data.SqlClient.SqlConnection initializedConnection = null;

		public DB()
		{ }

		/// <summary>
		/// Reads DSN once and appends "; ", so a setting Server=x;Database=y becomes
		/// "Server=x;Database=y; ". Later edits to the setting are not seen, because the cached
		/// value is returned.
		/// </summary>
		public static string Connection
  {
			get
			{
				if (_dbConnection == null)
      {
					_dbConnection = ConfigurationManager.AppSettings["DSN"] + "; ";
				}
				return _dbConnection;
			}
		}

		/// <summary>
		/// Same caching pattern as Connection, but for LabellingDSN and with its own field; no
		/// method in this class uses it.
		/// </summary>
		public static string StatsConnection
  {
			get
			{
				if (_statsDbConnection == null)
      {
					_statsDbConnection = ConfigurationManager.AppSettings["LabellingDSN"] + "; ";
				}
				return _statsDbConnection;
			}
		}

		/// <summary>
		/// Runs cmdText as a text command with the given parameters on a new connection for each
		/// attempt. SqlDataAdapter.Fill opens and closes the connection itself, which is why there
		/// is no Open call.
		/// </summary>
		public static System.Data.DataSet ExecuteDataset(string cmdText, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {
			System.Data.DataSet ds = new System.Data.DataSet();
			int maxcount = 4;
			bool retry = true;
			// The loop continues only while the previous attempt threw; i runs from 0 to 3, so
			// there are at most four attempts.
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(Connection))
					{
	using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(cmdText, conn))
						{
							cmd.Parameters.AddRange(sqlParams);
							try
							{
							using (System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmd))
	{
								da.Fill(ds);
							}
							}
							finally
							{
								// A SqlParameter can belong to only one parameter collection at a
								// time. Clearing detaches the caller's parameters so the next
								// attempt, or the caller, can add them to another command without
								// an ArgumentException.
								cmd.Parameters.Clear();
							}
						}
					}
				}
    catch
    {
					// Any exception from opening, adding parameters or filling leads to another
					// attempt, and the exception itself is dropped.
					retry = true;
				}
			}
			return ds;
		}

		/// <summary>
		/// Creates the shared connection on first use and opens it again when its state is Closed
		/// or Broken; in any other state it is returned as is. Because every later call returns the
		/// same instance, callers must not dispose it.
		/// </summary>
		public static System.Data.SqlClient.SqlConnection SQLConnection
  {
			get
			{
				if (initializedConnection == null)
      {
					initializedConnection = new System.Data.SqlClient.SqlConnection(Connection);
				}
				if (initializedConnection.State == System.Data.ConnectionState.Broken || initializedConnection.State == System.Data.ConnectionState.Closed)
      {
					initializedConnection.Open();
				}

				int maxTries = 3;
				int waitingTimePerTry = 2;

				// While the state is Connecting, waits up to three times for 2 milliseconds each
				// (Thread.Sleep takes milliseconds). That is at most about 6 ms, after which the
				// connection is returned in whatever state it has reached.
				for (int tries = 0; tries < maxTries; tries++)
				{
					if (initializedConnection.State == System.Data.ConnectionState.Connecting)
	{
						Thread.Sleep(waitingTimePerTry);
					}
					else
	{
						break;
					}
				}

				return initializedConnection;
			}
		}

		/// <summary>
		/// Same steps and the same retry and Parameters.Clear rule as ExecuteDataset, just under
		/// another name.
		/// </summary>
		public static System.Data.DataSet GetDataset(string cmdText, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {
			System.Data.DataSet ds = new System.Data.DataSet();
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(Connection))
					{
	using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(cmdText, conn))
						{
							cmd.Parameters.AddRange(sqlParams);
							try
							{
							using (System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmd))
	{
								da.Fill(ds);
							}
							}
							finally
							{
								cmd.Parameters.Clear();
							}
						}
					}
				}
    catch
    {
					retry = true;
				}
			}
			return ds;
		}

		/// <summary>
		/// A call with only text binds to this overload rather than the params one. It goes through
		/// SqlHelper, which manages the connection, and returns null rather than an empty DataSet
		/// when all four attempts fail.
		/// </summary>
		public static System.Data.DataSet GetDataset(string cmdText)
  {
			System.Data.DataSet ds = null;
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					ds = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Connection, CommandType.Text, cmdText);
				}
    catch
    {
					retry = true;
				}
			}
			return ds;
		}

		/// <summary>
		/// Fills the caller's DataSet and returns the row count that Fill reports; -1 means every
		/// attempt failed.
		/// </summary>
		public static int FillDataset(string cmdText, ref DataSet ds)
  {
			int rows = -1;
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(Connection))
					{
	using (System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmdText, conn))
						{
							rows = da.Fill(ds);
						}
					}
				}
    catch
    {
					retry = true;
				}
			}
			return rows;
		}

		/// <summary>
		/// A call with only text binds to this method rather than to GetReader(string, params
		/// object[]), because C# prefers an overload that needs no params expansion.
		/// </summary>
		public static System.Data.SqlClient.SqlDataReader GetReader(string cmdText)
  {
			return ExecuteReader(cmdText);
		}

		/// <summary>
		/// SqlHelper opens the connection for the reader and closes it when the reader closes, so
		/// the caller must close the reader. Returns null after four failures.
		/// </summary>
		public static System.Data.SqlClient.SqlDataReader ExecuteReader(string cmdText)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Connection, CommandType.Text, cmdText);
				}
    catch
    {
					retry = true;
				}
			}

			return null;
		}

		/// <summary>
		/// Makes a single attempt, so any exception reaches the caller.
		/// </summary>
		public static System.Data.SqlClient.SqlDataReader ExecuteReader(string cmdText, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {

			return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Connection, CommandType.Text, cmdText, sqlParams);
		}

		/// <summary>
		/// A call with only text binds to this overload and gets an object back. Any SqlParameter
		/// argument selects the string-returning overload instead. The result is the first column
		/// of the first row, which may be DBNull, or null when there is no row or all attempts
		/// fail.
		/// </summary>
		public static object ExecuteScalar(string cmdText)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(Connection))
					{
	// ExecuteScalar needs an open connection, unlike the adapter paths, hence the explicit Open.
	conn.Open();
						using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(cmdText, conn))
						{
							return cmd.ExecuteScalar();
						}
					}
				}
    catch
    {
					retry = true;
				}
			}

			return null;
		}

		/// <summary>
		/// Same result as ExecuteScalar(string), but through SqlHelper.
		/// </summary>
		public static object GetScalar(string cmdText)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Connection, CommandType.Text, cmdText);
				}
    catch
    {
					retry = true;
				}
			}

			return null;
		}

		public static string ExecuteScalar(string cmdText, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {
			object o = null;
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					o = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Connection, CommandType.Text, cmdText, sqlParams);
				}
    catch
    {
					retry = true;
				}
			}
			// null and DBNull both become string.Empty. So a COUNT of 3 returns "3", while a NULL
			// value, an empty result and four failures all return the same empty string.
			return o != null && !Convert.IsDBNull(o) ? o.ToString() : string.Empty;
		}

		/// <summary>
		/// Returns the affected row count of a text command. A call with a name and no parameters
		/// binds here, not to the stored-procedure overload.
		/// </summary>
		public static int Execute(string cmdText)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Connection, CommandType.Text, cmdText);
				}
    catch
    {
					// i == 3 marks the fourth attempt; throw; passes the original exception up
					// with its stack trace.
					if (i == maxcount - 1)
						throw;
					retry = true;
				}
			}

			return 0;
		}

		/// <summary>
		/// Same retry-then-rethrow rule as Execute(string), with parameters and no return value.
		/// </summary>
		public static void ExecuteNonQuery(string cmdText, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Connection, CommandType.Text, cmdText, sqlParams);
				}
    catch
    {
					if (i == maxcount - 1)
						throw;
					retry = true;
				}
			}
		}

		/// <summary>
		/// Runs the stored procedure spName; the DataSet made up front is returned, empty, only
		/// when all four attempts fail.
		/// </summary>
		public static System.Data.DataSet GetDatasetSP(string spName, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {
			DataSet ds = new System.Data.DataSet();
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Connection, CommandType.StoredProcedure, spName, sqlParams);
				}
    catch
    {
					retry = true;
				}
			}
			return ds;
		}

		/// <summary>
		/// Chosen only when at least one SqlParameter is passed. Each failure is written to DevLog
		/// under the label GetReader before the retry, and 0 is returned after four failures.
		/// </summary>
		public static int Execute(string spName, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Connection, CommandType.StoredProcedure, spName, sqlParams);
				}
    catch (Exception ex)
    {
					Renmenex.ContentUpdate.DevLog.Write("GetReader", ex.Message);
					retry = true;
				}
			}

			return 0;
		}

		/// <summary>
		/// Opens a new connection for each attempt and returns a reader created with
		/// CommandBehavior.CloseConnection, so closing the reader also closes that connection. The
		/// using block disposes only the command. sqlParams go to AddRange, so each element must be
		/// a SqlParameter.
		/// </summary>
		public static SqlDataReader GetReader(string spName, params object[] sqlParams)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				SqlConnection sqlConn = new SqlConnection(Connection);
				try
    {
					sqlConn.Open();
					using (SqlCommand cmd = new SqlCommand(spName, sqlConn) { CommandType = CommandType.StoredProcedure })
					{
	cmd.Parameters.AddRange(sqlParams);
						try
						{
						return cmd.ExecuteReader(CommandBehavior.CloseConnection);
						}
						catch
						{
							// Detaches the parameters before rethrowing, so the next attempt can
							// add them to its new command.
							cmd.Parameters.Clear();
							throw;
						}
					}
				}
    catch (Exception ex)
    {
					// Logged and retried; the method returns null after the fourth failure.
					Renmenex.ContentUpdate.DevLog.Write("GetReader", ex.Message);
					retry = true;
				}
			}

			return null;
		}

		/// <summary>
		/// Returns the affected row count, or 0 after four failures, so 0 alone does not tell
		/// failure from no rows.
		/// </summary>
		public static int ExecuteNonQuerySP(string spName, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Connection, CommandType.StoredProcedure, spName, sqlParams);
				}
    catch
    {
					retry = true;
				}
			}

			return 0;
		}

		/// <summary>
		/// Returns the first column of the first row of the procedure's result, or null after four
		/// failures.
		/// </summary>
		public static object ExecuteScalarSP(string spName, params System.Data.SqlClient.SqlParameter[] sqlParams)
  {
			int maxcount = 4;
			bool retry = true;
			for (int i = 0; retry == true && i < maxcount; i++)
   {
				retry = false;
				try
    {
					return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Connection, CommandType.StoredProcedure, spName, sqlParams);
				}
    catch
    {
					retry = true;
				}
			}

			return null;
		}

		/// <summary>
		/// Closes the connection only when it is Open; null and already closed connections are left
		/// alone, so repeated calls are harmless.
		/// </summary>
		public static void CloseConnection(System.Data.SqlClient.SqlConnection conn)
  {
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
			// Both null and "" become DBNull, so an empty string is stored as NULL.
			if (string.IsNullOrEmpty(value))
				param.Value = DBNull.Value;
			else
				param.Value = value;
			cmd.Parameters.Add(param);
		}

		public static void AddInt32Parameter(System.Data.SqlClient.SqlCommand cmd, string parameterName, int? value)
  {
			System.Data.SqlClient.SqlParameter param = new System.Data.SqlClient.SqlParameter();
			param.ParameterName = parameterName;
			param.DbType = System.Data.DbType.Int32;
			// Only a missing value becomes DBNull; 0 is sent as 0.
			if (!value.HasValue)
				param.Value = DBNull.Value;
			else
				param.Value = value.Value;
			cmd.Parameters.Add(param);
		}

		public static void AddDateTimeParameter(System.Data.SqlClient.SqlCommand cmd, string parameterName, DateTime? value)
  {
			System.Data.SqlClient.SqlParameter param = new System.Data.SqlClient.SqlParameter();
			param.ParameterName = parameterName;
			param.DbType = System.Data.DbType.DateTime;
			// A null value becomes DBNull; any other value is sent as a DbType.DateTime parameter.
			if (!value.HasValue)
				param.Value = DBNull.Value;
			else
				param.Value = value.Value;
			cmd.Parameters.Add(param);
		}
	}
}
