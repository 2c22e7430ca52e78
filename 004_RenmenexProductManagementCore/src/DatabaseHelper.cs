using System.Data;
using System.Configuration;
using System;
using System.Globalization;

namespace Renmenex.ProductManagement.Core
{
    public sealed class DatabaseHelper
    {
        public static string ConnectionString
        {
            get
            {
                return ConfigurationManager.AppSettings["DSN"] != null 
                    ? ConfigurationManager.AppSettings["DSN"].ToString()
                    : string.Empty;
            }
        }
        public static string GetTextById(DataTable data, string idColumnName, string textColumnName, int idValue)
        {
            try
            {
                DataRow[] result = data.Select(string.Format("[{0}] = {1}", idColumnName, idValue));
                if (result.Length > 0)
                {
                    return result[0][textColumnName].ToString();
                }
            }
            catch (Exception) { }

            return string.Empty;
        }

        /// <summary>
		/// It converts a object to Int32.
		/// </summary>
		public static int ToInt32(object source)
		{
			if (source is DBNull) return 0;

			return Convert.ToInt32(source);
		}
		/// <summary>
		/// It converts a object to Int64.
		/// </summary>
		public static long ToInt64(object source)
		{
			if (source is DBNull) return 0;

			return Convert.ToInt64(source);
		}
		/// <summary>
		/// It converts a object to Byte.
		/// </summary>
		public static byte ToByte(object source)
		{
			if (source is DBNull) return 0;

			return Convert.ToByte(source);
		}
		/// <summary>
		/// It converts a object to Double.
		/// </summary>
		public static double ToDouble(object source)
		{
			if (source is DBNull) return double.MinValue;

			return Convert.ToDouble(source);
		}
		/// <summary>
		/// It converts a object to System.String.
		/// </summary>
		public static string ToString(object source)
		{
			if (source == null || source is DBNull) return "";

			return source.ToString();
		}

        /// <summary>
        /// Liefert einen String zurück in dem jeder Wortanfang des übergebenen Parameters mit einem Großbuchstaben beginnt
        /// </summary>
        /// <param name="source">zu formatierender Objekt</param>
        /// <returns>String</returns>
        public static string ToStringCapitalize( object source )
        {
            if( source == null || source is DBNull ) return "";

            string result = source.ToString( );
            result = CultureInfo.CurrentCulture.TextInfo.ToTitleCase( result );
            return result;
        }

        /// <summary>
        /// It converts a object to Boolean.
        /// </summary>
        public static bool ToBoolean(object source)
		{
			if (source is DBNull) return false;

			return Convert.ToBoolean(source);
		}
		/// <summary>
		/// It converts a object to Decimal.
		/// </summary>
		public static decimal ToDecimal(object source)
		{
			if (source is DBNull) return 0;

			return Convert.ToDecimal(source);
		}

		/// <summary>
		/// It converts a object to Date.
		/// </summary>
		public static DateTime ToDateTime(object source)
		{
			if (source is DBNull) return DateTime.Now;

			return Convert.ToDateTime(source);
		}

		/// <summary>
		/// It converts a object to Date.
		/// </summary>
		public static DateTime ToDateTimeFromDB(object source)
		{
			if (source is DBNull) return DateTime.MinValue;

			return Convert.ToDateTime(source);
		}
    }
}
