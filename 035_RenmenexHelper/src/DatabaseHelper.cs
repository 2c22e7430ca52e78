/*
 * Turns raw values read from ADO.NET rows into .NET types with fixed fallbacks for DBNull, and
 * exposes the connection string that the other helpers pass to SqlHelper. The casting methods are
 * independent of each other. ToDateTimeFromDB and DateTimeToDb pair up so that DateTime.MinValue
 * stands for a database NULL in both directions. The two lookup helpers swallow every exception
 * and answer with an empty string or false instead.
 */
using System;
using System.Configuration;
using Microsoft.ApplicationBlocks.Data;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;

namespace Renmenex.Helper
{
    /// <summary>
    /// Four public strings naming a table, its key and value columns, and a condition; the struct
    /// has no behavior of its own.
    /// </summary>
    public struct SettingConfig
    {
        public string TableName;
        public string KeyColumnName;
        public string ValueColumnName;
        public string Condition;
    }

    public class DatabaseHelper
    {
        #region Variables

        /// <summary>
        /// Reads the "DSN" key from appSettings on every access. When the key is missing, the empty
        /// string is returned, and SqlHelper then receives that as the connection string.
        /// </summary>
        public static string ConnectionString
        {
            get
            {
                if (ConfigurationManager.AppSettings["DSN"] != null)
                {
                    return ConfigurationManager.AppSettings["DSN"];
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        #endregion Variables

        #region Casting Methods

        /// <summary>
        /// DBNull becomes 0. Other values go through Convert, so a plain null also gives 0, while
        /// non-numeric text or a value outside the Int32 range throws.
        /// </summary>
        public static int ToInt32(object source)
        {
            if (source is DBNull)
            {
                return 0;
            }
            return Convert.ToInt32(source);
        }

        public static long ToInt64(object source)
        {
            if (source is DBNull)
            {
                return 0;
            }
            return Convert.ToInt64(source);
        }

        /// <summary>
        /// Values outside 0 to 255, e.g. 300, make Convert.ToByte throw an OverflowException.
        /// </summary>
        public static byte ToByte(object source)
        {
            if (source is DBNull)
            {
                return 0;
            }
            return Convert.ToByte(source);
        }

        /// <summary>
        /// DBNull maps to double.MinValue rather than 0, so a NULL column can be told apart from a
        /// stored zero by comparing against that value.
        /// </summary>
        public static double ToDouble(object source)
        {
            if (source is DBNull)
            {
                return double.MinValue;
            }
            return Convert.ToDouble(source);
        }

        /// <summary>
        /// Unlike the numeric casts, this one also checks for null, so both null and DBNull give
        /// the empty string.
        /// </summary>
        public static string ToString(object source)
        {
            if (source == null || source is DBNull)
            {
                return @"";
            }
            return source.ToString();
        }

        /// <summary>
        /// Title-cases with the current culture's TextInfo, e.g. "anna maria" becomes "Anna Maria";
        /// ToTitleCase leaves words already in all capitals unchanged.
        /// </summary>
        public static string ToStringCapitalize(object source)
        {
            if (source == null || source is DBNull)
            {
                return @"";
            }
            string value = source.ToString();
            value = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(value);
            return value;
        }

        /// <summary>
        /// Convert accepts bool, numbers (non-zero is true) and the strings "True" or "False"; any
        /// other text throws.
        /// </summary>
        public static bool ToBoolean(object source)
        {
            if (source is DBNull)
            {
                return false;
            }
            return Convert.ToBoolean(source);
        }

        public static decimal ToDecimal(object source)
        {
            if (source is DBNull)
            {
                return decimal.Zero;
            }
            return Convert.ToDecimal(source);
        }

        /// <summary>
        /// DBNull gives the current local time here, whereas ToDateTimeFromDB gives
        /// DateTime.MinValue for the same input.
        /// </summary>
        public static DateTime ToDateTime(object source)
        {
            if (source is DBNull)
            {
                return DateTime.Now;
            }
            return Convert.ToDateTime(source);
        }

        public static DateTime ToDateTimeFromDB(object source)
        {
            if (source is DBNull)
            {
                return DateTime.MinValue;
            }
            return Convert.ToDateTime(source);
        }

        /// <summary>
        /// Inverse of ToDateTimeFromDB: DateTime.MinValue is written as DBNull, so a value read as
        /// NULL and saved back stays NULL.
        /// </summary>
        public static object DateTimeToDb(DateTime source)
        {
            if (source == DateTime.MinValue)
            {
                return DBNull.Value;
            }
            return source;
        }

        #endregion Casting Methods

        #region Helper Methods

        /// <summary>
        /// Filters with DataTable.Select using an expression such as "[CountryId] = 5" and returns
        /// the first match's textColumnName as text. No match, a null table, an unknown column or
        /// an invalid expression all end as the empty string, because every exception is swallowed.
        /// </summary>
        public static string GetTextById(DataTable data, string idColumnName, string textColumnName, int idValue)
        {
            try
            {
                DataRow[] dataRow = data.Select(string.Format("[{0}] = {1}", idColumnName, idValue));
                if (dataRow.Length > 0)
                {
                    return dataRow[0][textColumnName].ToString();
                }
            }
            catch (Exception)
            {
            }
            return string.Empty;
        }

        /// <summary>
        /// Asks INFORMATION_SCHEMA.COLUMNS whether the table has the column; ExecuteScalar returns
        /// null when no row comes back. Null names are sent as empty strings, and any failure, such
        /// as an empty connection string, gives false.
        /// </summary>
        public static bool IsExistedColumn(string tableName, string columnName)
        {
            try
            {
                string query = @"SELECT column_name FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = @table_name AND column_name = @column_name";
                SqlParameter[] parameters = new SqlParameter[2];
                parameters[0] = new SqlParameter("@table_name", (object)tableName ?? string.Empty);
                parameters[1] = new SqlParameter("@column_name", (object)columnName ?? string.Empty);
                object column = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, query, parameters);
                if (column != null)
                {
                    return true;
                }
            }
            catch (Exception)
            {
            }
            return false;
        }

        #endregion Helper Methods
    }
}
