// Stand-in for Microsoft.ApplicationBlocks.Data.SqlHelper (the Data Access Application Block), which no
// package registry serves. Written from this project's callers: the ExecuteNonQuery, ExecuteDataset,
// ExecuteReader and ExecuteScalar overloads they call, handing on to System.Data.SqlClient.
// The (connection, spName, params object[] values) form finds the procedure's parameters by a query on
// INFORMATION_SCHEMA.PARAMETERS (kept per connection string and procedure) and assigns the values in order.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace Microsoft.ApplicationBlocks.Data
{
    public sealed class SqlHelper
    {
        private SqlHelper() { }

        // ---- command preparation -------------------------------------------------------------

        private static SqlCommand PrepareCommand(SqlConnection connection, CommandType commandType, string commandText,
                                                 SqlParameter[] commandParameters, out bool mustCloseConnection)
        {
            if (connection == null) throw new ArgumentNullException("connection");
            if (commandText == null || commandText.Length == 0) throw new ArgumentNullException("commandText");
            mustCloseConnection = false;
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
                mustCloseConnection = true;
            }
            SqlCommand command = new SqlCommand(commandText, connection);
            command.CommandType = commandType;
            if (commandParameters != null)
            {
                foreach (SqlParameter p in commandParameters)
                {
                    if (p == null) continue;
                    if ((p.Direction == ParameterDirection.Input || p.Direction == ParameterDirection.InputOutput) && p.Value == null)
                        p.Value = DBNull.Value;
                    command.Parameters.Add(p);
                }
            }
            return command;
        }

        private static readonly Hashtable paramCache = Hashtable.Synchronized(new Hashtable());

        // The stored procedure's parameters in declared order, values assigned positionally.
        private static SqlParameter[] ParametersFor(string connectionString, string spName, object[] parameterValues)
        {
            if (spName == null || spName.Length == 0) throw new ArgumentNullException("spName");
            string key = connectionString + ":" + spName;
            SqlParameter[] template = (SqlParameter[])paramCache[key];
            if (template == null)
            {
                string name = spName;
                int dot = name.LastIndexOf('.');
                if (dot >= 0) name = name.Substring(dot + 1);
                name = name.Trim('[', ']');
                List<SqlParameter> found = new List<SqlParameter>();
                using (SqlConnection cn = new SqlConnection(connectionString))
                using (SqlCommand cmd = new SqlCommand(
                    "SELECT PARAMETER_NAME, PARAMETER_MODE FROM INFORMATION_SCHEMA.PARAMETERS " +
                    "WHERE SPECIFIC_NAME = @SpName AND ORDINAL_POSITION > 0 ORDER BY ORDINAL_POSITION", cn))
                {
                    cmd.Parameters.AddWithValue("@SpName", name);
                    cn.Open();
                    using (SqlDataReader r = cmd.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            // Only the name and direction are taken from the server, so each
                            // parameter's type is inferred from the value assigned to it; the
                            // library's parameter discovery (SqlCommandBuilder.DeriveParameters)
                            // also brings each parameter's declared type and size.
                            SqlParameter p = new SqlParameter();
                            p.ParameterName = r.GetString(0);
                            string mode = r.IsDBNull(1) ? "IN" : r.GetString(1);
                            if (string.Equals(mode, "INOUT", StringComparison.OrdinalIgnoreCase))
                                p.Direction = ParameterDirection.InputOutput;
                            else if (string.Equals(mode, "OUT", StringComparison.OrdinalIgnoreCase))
                                p.Direction = ParameterDirection.Output;
                            found.Add(p);
                        }
                    }
                }
                template = found.ToArray();
                paramCache[key] = template;
            }
            // A null or empty values array still goes through the lookup and this count check, so
            // a call with no values to a procedure that declares parameters throws here; the
            // library skips discovery when no values are given and runs the procedure with no
            // parameters.
            int count = parameterValues == null ? 0 : parameterValues.Length;
            if (count != template.Length)
                throw new ArgumentException("Parameter count does not match Parameter Value count.");
            SqlParameter[] result = new SqlParameter[template.Length];
            for (int i = 0; i < template.Length; i++)
            {
                SqlParameter p = new SqlParameter();
                p.ParameterName = template[i].ParameterName;
                p.Direction = template[i].Direction;
                object v = parameterValues[i];
                if (v is IDbDataParameter) v = ((IDbDataParameter)v).Value;
                p.Value = v ?? DBNull.Value;
                result[i] = p;
            }
            return result;
        }

        // ---- ExecuteNonQuery ------------------------------------------------------------------

        public static int ExecuteNonQuery(string connectionString, CommandType commandType, string commandText)
        {
            return ExecuteNonQuery(connectionString, commandType, commandText, (SqlParameter[])null);
        }

        public static int ExecuteNonQuery(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            if (connectionString == null || connectionString.Length == 0) throw new ArgumentNullException("connectionString");
            using (SqlConnection connection = new SqlConnection(connectionString))
            {
                connection.Open();
                return ExecuteNonQuery(connection, commandType, commandText, commandParameters);
            }
        }

        public static int ExecuteNonQuery(string connectionString, string spName, params object[] parameterValues)
        {
            return ExecuteNonQuery(connectionString, CommandType.StoredProcedure, spName, ParametersFor(connectionString, spName, parameterValues));
        }

        public static int ExecuteNonQuery(SqlConnection connection, CommandType commandType, string commandText)
        {
            return ExecuteNonQuery(connection, commandType, commandText, (SqlParameter[])null);
        }

        public static int ExecuteNonQuery(SqlConnection connection, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            bool mustClose;
            SqlCommand cmd = PrepareCommand(connection, commandType, commandText, commandParameters, out mustClose);
            try
            {
                return cmd.ExecuteNonQuery();
            }
            finally
            {
                cmd.Parameters.Clear();
                if (mustClose) connection.Close();
            }
        }

        // ---- ExecuteDataset -------------------------------------------------------------------

        public static DataSet ExecuteDataset(string connectionString, CommandType commandType, string commandText)
        {
            return ExecuteDataset(connectionString, commandType, commandText, (SqlParameter[])null);
        }

        public static DataSet ExecuteDataset(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            if (connectionString == null || connectionString.Length == 0) throw new ArgumentNullException("connectionString");
            using (SqlConnection connection = new SqlConnection(connectionString))
            {
                connection.Open();
                return ExecuteDataset(connection, commandType, commandText, commandParameters);
            }
        }

        public static DataSet ExecuteDataset(string connectionString, string spName, params object[] parameterValues)
        {
            return ExecuteDataset(connectionString, CommandType.StoredProcedure, spName, ParametersFor(connectionString, spName, parameterValues));
        }

        public static DataSet ExecuteDataset(SqlConnection connection, CommandType commandType, string commandText)
        {
            return ExecuteDataset(connection, commandType, commandText, (SqlParameter[])null);
        }

        public static DataSet ExecuteDataset(SqlConnection connection, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            bool mustClose;
            SqlCommand cmd = PrepareCommand(connection, commandType, commandText, commandParameters, out mustClose);
            try
            {
                using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                {
                    DataSet ds = new DataSet();
                    da.Fill(ds);
                    return ds;
                }
            }
            finally
            {
                cmd.Parameters.Clear();
                if (mustClose) connection.Close();
            }
        }

        // ---- ExecuteReader --------------------------------------------------------------------

        // An output parameter gets its value when the reader is closed: the parameters stay attached then.
        private static void ClearInputParameters(SqlCommand cmd)
        {
            foreach (SqlParameter p in cmd.Parameters) if (p.Direction != ParameterDirection.Input) return;
            cmd.Parameters.Clear();
        }

        public static SqlDataReader ExecuteReader(string connectionString, CommandType commandType, string commandText)
        {
            return ExecuteReader(connectionString, commandType, commandText, (SqlParameter[])null);
        }

        // The reader owns the connection: closing the reader closes it.
        public static SqlDataReader ExecuteReader(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            if (connectionString == null || connectionString.Length == 0) throw new ArgumentNullException("connectionString");
            SqlConnection connection = new SqlConnection(connectionString);
            try
            {
                connection.Open();
                bool mustClose;
                SqlCommand cmd = PrepareCommand(connection, commandType, commandText, commandParameters, out mustClose);
                SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection);
                ClearInputParameters(cmd);
                return reader;
            }
            catch
            {
                connection.Close();
                throw;
            }
        }

        public static SqlDataReader ExecuteReader(string connectionString, string spName, params object[] parameterValues)
        {
            return ExecuteReader(connectionString, CommandType.StoredProcedure, spName, ParametersFor(connectionString, spName, parameterValues));
        }

        public static SqlDataReader ExecuteReader(SqlConnection connection, CommandType commandType, string commandText)
        {
            return ExecuteReader(connection, commandType, commandText, (SqlParameter[])null);
        }

        // The caller owns the connection; one opened here is closed with the reader.
        public static SqlDataReader ExecuteReader(SqlConnection connection, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            bool mustClose;
            SqlCommand cmd = PrepareCommand(connection, commandType, commandText, commandParameters, out mustClose);
            try
            {
                SqlDataReader reader = mustClose ? cmd.ExecuteReader(CommandBehavior.CloseConnection) : cmd.ExecuteReader();
                ClearInputParameters(cmd);
                return reader;
            }
            catch
            {
                if (mustClose) connection.Close();
                throw;
            }
        }

        // ---- ExecuteScalar --------------------------------------------------------------------

        public static object ExecuteScalar(string connectionString, CommandType commandType, string commandText)
        {
            return ExecuteScalar(connectionString, commandType, commandText, (SqlParameter[])null);
        }

        public static object ExecuteScalar(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            if (connectionString == null || connectionString.Length == 0) throw new ArgumentNullException("connectionString");
            using (SqlConnection connection = new SqlConnection(connectionString))
            {
                connection.Open();
                return ExecuteScalar(connection, commandType, commandText, commandParameters);
            }
        }

        public static object ExecuteScalar(string connectionString, string spName, params object[] parameterValues)
        {
            return ExecuteScalar(connectionString, CommandType.StoredProcedure, spName, ParametersFor(connectionString, spName, parameterValues));
        }

        public static object ExecuteScalar(SqlConnection connection, CommandType commandType, string commandText)
        {
            return ExecuteScalar(connection, commandType, commandText, (SqlParameter[])null);
        }

        public static object ExecuteScalar(SqlConnection connection, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            bool mustClose;
            SqlCommand cmd = PrepareCommand(connection, commandType, commandText, commandParameters, out mustClose);
            try
            {
                return cmd.ExecuteScalar();
            }
            finally
            {
                cmd.Parameters.Clear();
                if (mustClose) connection.Close();
            }
        }
    }
}
