/*
 * Builds SQL Server connection strings and converts values read from a SqlDataReader into CLR
 * types, so the loaders can write DB.ToInt32(reader["col"]) without type checks. All connection
 * strings share server, login and pooling options and differ only in Initial Catalog. The number
 * parsers, ToString and ToDateTime fall back to 0, an empty string or DateTime.MinValue on DBNull
 * or unparsable input. ToBoolean and ToDecimal only map DBNull to a default and otherwise defer to
 * Convert.
 */
using System;
using System.Data.SqlClient;

namespace Renmenex.CUManager
{
    public class DB
    {
        public static string CUStatsConStr
        {
            get
            {
                return "Data Source=dbserver.example;Password=<DB_PASSWORD>;Persist Security Info=True;User ID=CU_Benutzer;Initial Catalog=CUStats;packet size=4096 ; min pool size=1;max pool size=100";
            }
        }

        /// <summary>
        /// Support_Customers, Support_Files and Support_MainProjects read through this fixed
        /// catalog rather than one chosen by the caller.
        /// </summary>
        public static string RenmenexComConStr
        {
            get
            {
                return "Data Source=dbserver.example;Password=<DB_PASSWORD>;Persist Security Info=True;User ID=CU_Benutzer;Initial Catalog=insymacom;packet size=4096 ; min pool size=1;max pool size=100";
            }
        }

        /// <summary>
        /// string.Format fills the {0} placeholder in Initial Catalog, so only the catalog differs
        /// from the fixed strings; Languages.Load passes its DBName here.
        /// </summary>
        public static string GetConStr(string DBName)
        {
            string conStr = "Data Source=dbserver.example;Password=<DB_PASSWORD>;Persist Security Info=True;User ID=CU_Benutzer;Initial Catalog={0};packet size=4096 ; min pool size=1;max pool size=100";
            return string.Format(conStr, DBName);
        }

        /// <summary>
        /// Parses the value's string form. DBNull gives an empty string, which fails to parse and
        /// yields 0, and so does text such as "12.5" or a number outside the int range. The source
        /// must not be null, because ToString is called on it.
        /// </summary>
        public static int ToInt32(object source)
        {
            int result = 0;
            int.TryParse(source.ToString(), out result);
            return result;
        }

        /// <summary>
        /// Same pattern as ToInt32 with the long range; unparsable or DBNull input gives 0.
        /// </summary>
        public static long ToInt64(object source)
        {
            long result = 0;
            long.TryParse(source.ToString(), out result);
            return result;
        }

        /// <summary>
        /// float.TryParse uses the current culture, so whether "1.5" parses depends on the decimal
        /// separator; failure gives 0.
        /// </summary>
        public static float ToFloat(object source)
        {
            float result = 0;
            float.TryParse(source.ToString(), out result);
            return result;
        }

        /// <summary>
        /// Same culture-dependent parsing as ToFloat; failure or DBNull gives 0.
        /// </summary>
        public static double ToDouble(object source)
        {
            double result = 0;
            double.TryParse(source.ToString(), out result);
            return result;
        }

        /// <summary>
        /// Maps null, DBNull, a boxed DateTime.MinValue and a boxed int 0 to an empty string, so 0
        /// gives "" and 7 gives "7"; any other value returns its own ToString.
        /// </summary>
        public static string ToString(object source)
        {
            if (source == null || source is DBNull)
            {
                return string.Empty;
            }
            else
            {
                // The check applies only to a boxed DateTime, so a string that looks like the
                // minimum date is returned unchanged.
                if (typeof(DateTime).IsAssignableFrom(source.GetType()) && DateTime.Parse(source.ToString()) == DateTime.MinValue)
                {
                    return string.Empty;
                }
                // Matches only a boxed int; a long or decimal 0 still returns "0".
                if(typeof(int).IsAssignableFrom(source.GetType()) && int.Parse(source.ToString())==0)
                {
                    return string.Empty;
                }
                else
                {
                    return source.ToString();
                }
            }
        }

        /// <summary>
        /// Only DBNull is mapped to false. Other values go through Convert.ToBoolean, so a string
        /// other than "True" or "False" (in any case) throws.
        /// </summary>
        public static bool ToBoolean(object source)
        {
            if (source is DBNull)
                return false;
            else
                return Convert.ToBoolean(source);
        }

        /// <summary>
        /// DBNull gives 0; other values use Convert.ToDecimal, which throws on text it cannot
        /// parse.
        /// </summary>
        public static decimal ToDecimal(object source)
        {
            if (source is DBNull)
                return 0;
            else
                return Convert.ToDecimal(source);
        }

        /// <summary>
        /// Trims before parsing and returns DateTime.MinValue when parsing fails, the same value
        /// ToString turns back into an empty string.
        /// </summary>
        public static DateTime ToDateTime(object source)
        {
            DateTime result = DateTime.MinValue;
            if (DateTime.TryParse(source.ToString().Trim(), out result))
            {
                return result;
            }
            else
            {
                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// A failed parse leaves MinValue, so MinValue and MaxValue both count as "no date". Null
        /// or whitespace-only input returns false before any parsing.
        /// </summary>
        public static bool IsDate(object source)
        {
            if (source != null && source.ToString().Trim().Length > 0)
            {
                string s = source.ToString();
                try
                {
                    DateTime dt = DateTime.MinValue;
                    DateTime.TryParse(s,out dt);
                    if (dt != DateTime.MinValue && dt != DateTime.MaxValue)
                        return true;
                    else
                        return false;
                }
                catch
                {
                    return false;
                }

            }
            else
            {
                return false;
            }
        }

        public static bool IsTime(object source)
        {
            // Unlike IsDate there is no null check here; an empty string returns false.
            if (source.ToString().Length > 0)
            {
                DateTime dt = DateTime.MinValue;
                // Prefixes today's short date and a space, so a bare time such as "14:30" is
                // parsed as a time on today's date and counts as valid.
                if (DateTime.TryParse(DateTime.Now.ToShortDateString()+" "+source.ToString(), out dt))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
