/*
 * Moves values between database form and .NET types. The To* readers map DBNull to a fixed
 * fallback: 0, false, "", double.MinValue, DateTime.Now or DateTime.MinValue. Other values go
 * through Convert. The ConvertToDBType overloads work the other way, turning MinValue sentinels
 * into DBNull.Value for binding with AddParam. Two string parsers rebuild date or time text into a
 * fixed layout and return the current time on any failure.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Renmenex.SessionState
{
	/// <summary>
    /// DB Utils Class
	/// </summary>
	public class SessionStateUtility
	{
		// Defaultable Status wenn nicht anders angegeben wird bei
        //Abteilung und Formen, Schlagworte, Sonstiges-Detail
        public const int DEFAULT_STATUS = 1;

        //Defaultable Sprache
        public const int DEFAULT_LANGUAGE = 1;
		/// <summary>
		/// An empty string becomes DBNull.Value and other text goes through Convert.ToInt32. For
		/// example, "12" gives a boxed 12, non-numeric text throws FormatException, and null yields
		/// 0.
		/// </summary>
		public static object ConvToDBInt(string txtvalue)
		{
			if (txtvalue != "")
				return Convert.ToInt32(txtvalue);
			else
				return System.DBNull.Value;
		}

        public static int ToInt32(object source)
        {
            if (source is System.DBNull)
                return 0;
            else
            {
                return Convert.ToInt32(source);
            }
        }

        public static long ToInt64(object source)
        {
            if (source is System.DBNull)
                return 0;
            else
            {
                return Convert.ToInt64(source);
            }
        }

        public static byte ToByte(object source)
        {
            if (source is System.DBNull)
                return 0;
            else
            {
                return Convert.ToByte(source);
            }
        }

		/// <summary>
		/// DBNull maps to double.MinValue rather than 0, and ConvertToDBType(double) turns that
		/// value back into DBNull.Value.
		/// </summary>
		public static double ToDouble(object source)
		{
			if (source is System.DBNull)
				return double.MinValue;
			else
			{
				return Convert.ToDouble(source);
			}
		}

        public static string ToString(object source)
        {
            if ((source == null) || (source is System.DBNull))
                return "";
            else
            {
                return source.ToString();
            }
        }

        public static bool ToBoolean(object source)
        {
            if (source is System.DBNull)
                return false;
            else
            {
                return Convert.ToBoolean(source);
            }
        }

        public static decimal ToDecimal(object source)
        {
            if (source is System.DBNull)
                return Decimal.Zero;
            else
            {
                return Convert.ToDecimal(source);
            }
        }

        /// <summary>
        /// For DBNull this returns the current time, whereas ToDateTimeFromDB below returns
        /// DateTime.MinValue.
        /// </summary>
        public static DateTime ToDateTime(object source)
        {
            if (source is System.DBNull)
                return DateTime.Now;
            else
            {
                return Convert.ToDateTime(source);
            }
        }

        public static DateTime ToDateTimeFromDB(object source)
        {
            if (source is System.DBNull)
                return DateTime.MinValue;
            else
            {
                return Convert.ToDateTime(source);
            }
        }

        public static DateTime ParseDateTime(string format, string value)
        {
            try
            {
                // The value must have at least three dot-separated parts, and single-digit first
                // and second parts are zero-padded. For example, "5.3.2010" becomes "05.03.2010
                // 00:00:00" before it is matched against format plus " hh:mm:ss".
                string[] arrValues = value.Split('.');
                if (arrValues[0].Length == 1)
                {
                    arrValues[0] = "0" + arrValues[0];
                }
                if (arrValues[1].Length == 1)
                {
                    arrValues[1] = "0" + arrValues[1];
                }
                value = String.Format("{0}.{1}.{2} 00:00:00", arrValues[0], arrValues[1], arrValues[2]);
                return DateTime.ParseExact(value, format + " hh:mm:ss", null);
            }
            catch
            {
                // Any failure, such as null input, too few parts or a mismatch with format,
                // returns DateTime.Now instead of throwing.
                return DateTime.Now;
            }
        }

        public static DateTime ParseTime(string value)
        {
            try
            {
                string[] arrValues = value.Split(':');
                if (arrValues[0].Length == 1)
                {
                    arrValues[0] = "0" + arrValues[0];
                }
                if (arrValues[1].Length == 1)
                {
                    arrValues[1] = "0" + arrValues[1];
                }

                // Hours and minutes are padded and placed on the fixed date 1.1.2001 with zero
                // seconds, so "9:5" parses to 09:05 on that day and only the time part carries
                // input.
                value = String.Format("01.01.2001 {0}:{1}:00", arrValues[0], arrValues[1]);
                return DateTime.ParseExact(value, "d.M.yyyy HH:mm:ss", null);
            }
            catch
            {
                return DateTime.Now;
            }
        }

        public static DateTime ParseDateTime(object source)
        {
            if (source is System.DBNull)
                return DateTime.MinValue;
            else
            {
                DateTime newDateTime;
                // The TryParse result is not checked, so unparseable text returns
                // DateTime.MinValue, the same value as DBNull.
                DateTime.TryParse(source.ToString(), out newDateTime);

                return newDateTime;
            }
        }

        public static void AddParam (SqlCommand cmd, string paramName, SqlDbType type, object value)
        {
            cmd.Parameters.Add(paramName, type);
            // Passing DBNull.Value, as ConvertToDBType produces it, sends SQL NULL.
            cmd.Parameters[paramName].Value = value;
        }

        public static object ConvertToDBType(string source)
        {
            // um generische Methode zu haben, alle Strings durchlassen
            return source;
        }

        public static object ConvertToDBType(bool source)
        {
            // um generische Methode zu haben, Wert durchlassen.
            return source;
        }

        /// <summary>
        /// The type's MinValue serves as the null sentinel and becomes DBNull.Value. Every other
        /// value is returned boxed. The double, int and DateTime overloads below follow the same
        /// rule.
        /// </summary>
        public static object ConvertToDBType(decimal source)
        {
            if (source == Decimal.MinValue)
                return DBNull.Value;
            else
                return source;
        }

        public static object ConvertToDBType(double source)
        {
            if (source == double.MinValue)
                return DBNull.Value;
            else
                return source;
        }

        public static object ConvertToDBType(int source)
        {
            if (source == int.MinValue)
                return DBNull.Value;
            else
                return source;
        }

        public static object ConvertToDBType(DateTime source)
        {
            if (source == DateTime.MinValue)
                return DBNull.Value;
            else
                return source;
        }
    }
}
