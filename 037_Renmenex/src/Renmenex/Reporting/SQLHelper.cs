/*
 * Builds SQL text and runs it against the database named by DB.ConStr. The SQL_ methods only
 * format strings: table names, field lists, values and clauses are spliced in verbatim, so callers
 * must pass text that is already valid SQL, or use the overloads that emit @field placeholders and
 * then bind matching parameters. The executing methods open a new SqlConnection for each call.
 * Those returning a DataSet, a count or a scalar close the connection before they return a result.
 * Those returning a SqlDataReader use CommandBehavior.CloseConnection, so the caller owns the
 * reader, and closing the reader is what closes the connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;


namespace Renmenex.Reporting
{
    public class SQLHelper
    {
        public SQLHelper()
        {
        }

        /// <summary>
        ///  Gibt ein SQL-Select Statement
        /// </summary>
        /// <param name="fields"></param>
        /// <param name="tablename"></param>
        /// <returns></returns>
        public static string SQL_Select(string fields, string tablename)
        {
            // Both arguments go in unchanged: SQL_Select("id, name", "ROLE") gives SELECT id, name
            // FROM ROLE.
            return string.Format("SELECT {0} FROM {1}", fields, tablename);
        }

        /// <summary>
        /// Gibt ein SQL-Select-Statement für eine bestimmte Tabelle zurück
        /// </summary>
        /// <param name="fields"></param>
        /// <param name="tablename"></param>
        /// <param name="whereclause"></param>
        /// <returns></returns>
        public static string SQL_Select(string fields, string tablename, string whereclause)
        {
            return string.Format("SELECT {0} FROM {1} WHERE({2})", fields, tablename, whereclause);
        }

        /// <summary>
        /// SQL-Select-Statement für eine bestimme Tabelle mit Sortierung
        /// </summary>
        /// <param name="fields"></param>
        /// <param name="tablename"></param>
        /// <param name="whereclause"></param>
        /// <param name="orderbyclause"></param>
        /// <returns></returns>
        public static string SQL_Select(string fields, string tablename, string whereclause, string orderbyclause)
        {
            // Only null omits the WHERE part; an empty string still yields the text WHERE ().
            if (whereclause != null)
            {
                string[] arr = { fields, tablename, whereclause, orderbyclause };
                // The string array fills the params object array, so its entries map to {0}
                // through {3} in order.
                return string.Format("SELECT {0} FROM {1} WHERE ({2}) ORDER BY {3}", arr);
            }
            else
            {
                string[] arr = { fields, tablename, orderbyclause };
                return string.Format("SELECT {0} FROM {1} ORDER BY {2}", arr);
            }
        }

        /// <summary>
        /// Gibt ein INSERT-Statement für eine bestimmte Tabelle zurück
        /// </summary>
        /// <param name="tablename"></param>
        /// <param name="fields"></param>
        /// <param name="values"></param>
        /// <returns></returns>
        public static string SQL_Insert(string tablename, string[] fields, string[] values)
        {
            string str_values;
            string SQL;
            string str_fields;
            int i;

            SQL = "INSERT INTO {0} ({1}) VALUES({2})";

            str_fields = "";
            str_values = "";

            // Items are joined with ", " and no comma follows the last item: fields {"a", "b"}
            // with values {"1", "'x'"} give INSERT INTO T (a, b) VALUES(1, 'x'). The two arrays
            // are joined separately, so their lengths are never compared, and values must already
            // be SQL literals.
            for (i = 0; i <= fields.Length - 1; i++)
            {
                if (i < fields.Length - 1)
                {
                    str_fields = str_fields + fields[i] + ", ";
                }
                else
                {
                    str_fields = str_fields + fields[i];
                }
            }

            for (i = 0; i <= values.Length - 1; i++)
            {
                if (i < values.Length - 1)
                {
                    str_values = str_values + values[i] + ", ";
                }
                else
                {
                    str_values = str_values + values[i];
                }
            }

            return string.Format(SQL, tablename, str_fields, str_values);
        }

        public static string SQL_Insert(string tablename, string[] fields)
        {
            string str_values;
            string SQL;
            string str_fields;
            int i;

            SQL = "INSERT INTO {0} ({1}) VALUES({2})";

            str_fields = "";
            str_values = "";

            for (i = 0; i <= fields.Length - 1; i++)
            {
                if (i < fields.Length - 1)
                {
                    str_fields = str_fields + fields[i] + ", ";
                }
                else
                {
                    str_fields = str_fields + fields[i];
                }
            }

            // Each value slot is a parameter named after its field, so fields {"name", "active"}
            // give VALUES(@name, @active), and the caller must bind SqlParameters with exactly
            // those names.
            for (i = 0; i <= fields.Length - 1; i++)
            {
                if (i < fields.Length - 1)
                {
                    str_values = str_values + "@" + fields[i] + ", ";
                }
                else
                {
                    str_values = str_values + "@" + fields[i];
                }
            }

            return string.Format(SQL, tablename, str_fields, str_values);
        }

        /// <summary>
        /// Gibt ein UPDATE-Statement für eine bestimmte Tabelle zurück
        /// </summary>
        /// <param name="tablename"></param>
        /// <param name="fields"></param>
        /// <param name="values"></param>
        /// <param name="whereclause"></param>
        /// <returns></returns>
        public static string SQL_Update(string tablename, string[] fields, string[] values, string whereclause)
        {
            string setclause;
            string SQL;
            int i;

            SQL = "UPDATE {0} SET {1} WHERE ({2})";

            setclause = "";

            // Pairs fields[i] with values[i], so {"a"} and {"1"} give SET a = 1. values needs at
            // least as many entries as fields, or indexing throws an IndexOutOfRangeException;
            // extra values are ignored.
            for (i = 0; i <= fields.Length - 1; i++)
            {
                if (i < fields.Length - 1)
                {
                    setclause = setclause + fields[i] + " = " + values[i] + ", ";
                }
                else
                {
                    setclause = setclause + fields[i] + " = " + values[i];
                }
            }

            return string.Format(SQL, tablename, setclause, whereclause);
        }

        public static string SQL_Update(string tablename, string[] fields, string whereclause)
        {
            string setclause;
            string SQL;
            int i;

            SQL = "UPDATE {0} SET {1} WHERE ({2})";

            setclause = "";

            for (i = 0; i <= fields.Length - 1; i++)
            {
                if (i < fields.Length - 1)
                {
                    // Writes each field as field = @field, so the parameters bound later must
                    // carry the field names with a leading @.
                    setclause = setclause + fields[i] + " = @" + fields[i] + ", ";
                }
                else
                {
                    setclause = setclause + fields[i] + " = @" + fields[i];
                }
            }

            return string.Format(SQL, tablename, setclause, whereclause);
        }

        public static string SQL_Update(string tablename, string setclause, string whereclause)
        {
            string SQL;
            SQL = "UPDATE {0} SET {1} WHERE ({2})";
            return string.Format(SQL, tablename, setclause, whereclause);
        }


        /// <summary>
        /// Gibt ein DELETE-Statement für eine bestimmte Tabelle zurück
        /// </summary>
        /// <param name="tablename"></param>
        /// <param name="whereclause"></param>
        /// <returns></returns>
        public static string SQL_Delete(string tablename, string whereclause)
        {
            string SQL;

            // The WHERE part is always emitted and the clause is wrapped in parentheses, so
            // whereclause must be a complete condition.
            SQL = "DELETE FROM {0} WHERE ({1})";

            return string.Format(SQL, tablename, whereclause);
        }

        /// <summary>
        /// Gibt die Spaltennamen einer bestimmten Tabelle als SqlDataReader zurück
        /// </summary>
        /// <param name="SQL"></param>
        /// <returns>SqlDataReader</returns>
        public static SqlDataReader GetSchemaOnly(string SQL)
        {
            SqlConnection cn = new SqlConnection(DB.ConStr);
            cn.Open();

            SqlCommand cmd = new SqlCommand(SQL, cn);
            cmd.CommandType = CommandType.Text;
            // SchemaOnly returns column metadata without rows. Read it through GetSchemaTable,
            // then close the reader to release the connection.
            return cmd.ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.CloseConnection);
        }

        public static object GetScalar(string SQL)
        {
            SqlConnection cn = new SqlConnection(DB.ConStr);
            cn.Open();

            SqlCommand cmd = new SqlCommand(SQL, cn);
            cmd.CommandType = CommandType.Text;

            object count;
            // ExecuteScalar yields the first column of the first row. It returns null when there
            // is no row and DBNull.Value when that column is NULL, and the value can be of any
            // type.
            count = cmd.ExecuteScalar();
            cn.Close();
            return count;

        }

        public static object GetScalar(string SQL, SqlParameter[] param)
        {
            SqlConnection cn = new SqlConnection(DB.ConStr);
            cn.Open();

            SqlCommand cmd = new SqlCommand(SQL, cn);
            // A SqlParameter can belong to only one command's collection, so passing the same
            // parameter objects to a second call throws an ArgumentException. Every overload that
            // takes param has this rule, so build fresh parameters for each call.
            cmd.Parameters.AddRange(param);
            cmd.CommandType = CommandType.Text;

            object count = cmd.ExecuteScalar();

            cn.Close();
            return count;
        }

        public static SqlDataReader ExecuteReader(string SQL)
        {
            SqlConnection cn = new SqlConnection(DB.ConStr);
            cn.Open();

            SqlCommand cmd = new SqlCommand(SQL, cn);
            cmd.CommandType = CommandType.Text;

            // The connection stays open until the returned reader is closed or disposed; wrapping
            // the reader in using, as ServiceType does, releases it.
            return cmd.ExecuteReader(CommandBehavior.CloseConnection);
        }

        public static SqlDataReader ExecuteReader(string SQL, SqlParameter[] param)
        {
            SqlConnection cn = new SqlConnection(DB.ConStr);
            cn.Open();

            SqlCommand cmd = new SqlCommand(SQL, cn);
            cmd.CommandType = CommandType.Text;
            cmd.Parameters.AddRange(param);

            return cmd.ExecuteReader(CommandBehavior.CloseConnection);
        }

        public static DataSet ExecuteDataset(string SQL)
        {
            SqlConnection con = new SqlConnection(DB.ConStr);
            DataSet ds = new DataSet();

            try
            {
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(SQL, con);
                // Fill adds one table per result set, named Table, Table1 and so on. The finally
                // block closes the connection even when Fill throws.
                da.Fill(ds);
            }
            finally
            {
                con.Close();
            }

            return ds;
        }

        public static DataSet ExecuteDataset(string sql, SqlParameter[] param)
        {
            SqlConnection con = new SqlConnection(DB.ConStr);
            DataSet ds = new DataSet();

            try
            {
                con.Open();
                SqlCommand cmd = new SqlCommand(sql, con);
                cmd.Parameters.AddRange(param);
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(ds);
            }
            finally
            {
                con.Close();
            }

            return ds;
        }

        public static SqlDataReader GetSingleResult(string SQL)
        {
            SqlConnection cn = new SqlConnection(DB.ConStr);
            cn.Open();

            SqlCommand cmd = new SqlCommand(SQL, cn);
            cmd.CommandType = CommandType.Text;

            // With SingleResult, only the first result set of the batch is available through the
            // reader.
            return cmd.ExecuteReader(CommandBehavior.SingleResult | CommandBehavior.CloseConnection);
        }

        public static SqlDataReader GetSingleResult(string SQL, SqlParameter[] param)
        {
            SqlConnection cn = new SqlConnection(DB.ConStr);
            cn.Open();

            SqlCommand cmd = new SqlCommand(SQL, cn);
            cmd.CommandType = CommandType.Text;
            cmd.Parameters.AddRange(param);
            return cmd.ExecuteReader(CommandBehavior.SingleResult | CommandBehavior.CloseConnection);
        }

        public static int ExecuteNonQuery(string SQL, SqlParameter[] param)
        {
            SqlConnection cn = new SqlConnection(DB.ConStr);
            SqlCommand cmd = new SqlCommand(SQL, cn);
            cmd.Parameters.AddRange(param);
            cmd.CommandType = CommandType.Text;
            cn.Open();

            // Returns the number of rows affected, or -1 when the statement reports no count, as a
            // SELECT does.
            int records = cmd.ExecuteNonQuery();

            cn.Close();
            return records;
        }

        public static int RunStoredProcedure(string StoredProcedure, SqlParameter[] param)
        {
            int returnValue = 0;
            SqlConnection cn = new SqlConnection(DB.ConStr);
            cn.Open();

            SqlCommand cmd = new SqlCommand(StoredProcedure, cn);
            cmd.CommandType = CommandType.StoredProcedure;
            // ExecuteNonQuery fills the output parameters in param, so callers read them from the
            // same array after this method returns, as RunAccounting does.
            cmd.Parameters.AddRange(param);

            // Any exception from the procedure is passed on to the caller after the connection is
            // closed.
            try
            {
                // The result is the rows-affected count the procedure reports, or -1 when it
                // reports none.
                returnValue = cmd.ExecuteNonQuery();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                cn.Close();
            }

            return returnValue;
        }

        public static object[] GetData(string SQL, SqlParameter[] param, string[] fields)
        {
            return new object[fields.Length];
        }
    }
}
