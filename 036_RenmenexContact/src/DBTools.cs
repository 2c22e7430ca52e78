/*
 * Conversion helpers between database values and .NET types. The To* methods map DBNull to a fixed
 * fallback and otherwise defer to System.Convert, while ConvToDBInt and GetDataValue turn missing
 * input into DBNull.
 */
using System;

namespace Renmenex.Contact
{
	public class DBTools
	{
		public static string DSN
  {
			get
			{
				// Appends ";" without the space that DB.Connection adds, and reads the setting
				// again on every call.
				return System.Configuration.ConfigurationManager.AppSettings["DSN"] + ";";
			}
		}

		public static object ConvToDBInt(string txtvalue)
  {
			// Non-empty text is parsed with Convert.ToInt32, so "42" gives 42 and non-numeric text
			// throws a FormatException.
			if (!string.IsNullOrEmpty(txtvalue))
   {
				return System.Convert.ToInt32(txtvalue);
			}
			else
   {
				return System.DBNull.Value;
			}
		}

		public static int ToInt32(object source)
		{
			if (source is System.DBNull)
			{
				return 0;
			}
			else
			{
				return System.Convert.ToInt32(source);
			}
		}

		public static double ToDouble(object source)
		{
			if (source is System.DBNull)
			{
				return 0;
			}
			else
			{
				return System.Convert.ToDouble(source);
			}
		}

		public static string ToString(object source)
		{
			// Unlike the other To* methods, this one also treats null as a missing value.
			if ((source == null) || (source is System.DBNull))
			{
				return "";
			}
			else
			{
				return source.ToString();
			}
		}

		public static bool ToBoolean(object source)
		{
			if (source is System.DBNull)
			{
				return false;
			}
			else
			{
				return System.Convert.ToBoolean(source);
			}
		}

		public static decimal ToDecimal(object source)
		{
			if (source is System.DBNull)
			{
				return decimal.Zero;
			}
			else
			{
				return System.Convert.ToDecimal(source);
			}
		}

		public static DateTime ToDateTime(object source)
		{
			if (source is System.DBNull)
			{
				// DBNull yields the current time, so two reads of the same NULL return different
				// values.
				return System.DateTime.Now;
			}
			else
			{
				return System.Convert.ToDateTime(source);
			}
		}

		/// <summary>
		/// Es wird geprüft ob der übergebene Wert null ist.
		/// Wenn ja wird System.DBNull.Value zurück gegeben, Wenn nein wird der übergebene wert unverändert zurück gegeben.
		/// </summary>
		/// <param name="value">Wert der geprüft werden soll.</param>
		public static object GetDataValue(object value)
		{
			if (value == null)
			{
				return System.DBNull.Value;
			}
			return value;
		}
	}
}
