/*
 * Static helpers that read the DSN connection string from application settings and convert between
 * form or database values and CLR types, mapping DBNull to a default for each type.
 */
namespace Renmenex.StatisticUI {
using System;
using System.Configuration;
using System.Web.UI;

public class DBTools {
    ///<summary>
    /// Constructor
    ///</summary>
    public DBTools() {
    }

    /// <summary>
    /// connection string from the application settings
    /// </summary>
    public static string DSN
    {
        get
        {
            // A semicolon is always appended, so a missing DSN setting yields just ";".
            return ConfigurationManager.AppSettings["DSN"] + ";";
        }
    }

    /// <summary>
    /// convert textbox value to database int value
    /// </summary>
    /// <param name="txtvalue">textbox value to be converted</param>
    /// <returns name="dbvalue">converted database value</returns>
    public static object ConvToDBInt(string txtvalue) {
        // Only the empty string becomes DBNull; null goes to Convert.ToInt32, which returns 0, and
        // non-numeric text throws a FormatException.
        if (txtvalue != "")
            return Convert.ToInt32(txtvalue);
        else
            return DBNull.Value;        
    }

    public static Int32 ToInt32(Object source) {
        if (source is DBNull)
            return 0;
        else
            return Convert.ToInt32(source);
    }

    public static double ToDouble(Object source) {
        if (source is DBNull)
            return 0;
        else
            return Convert.ToDouble(source);
    }

    /// <summary>
    /// Unlike the other converters, this one also treats null as empty.
    /// </summary>
    public static string ToString(Object source) {
        if (source == null || source is DBNull)
            return "";
        else
            return source.ToString();
    }

    public static bool ToBoolean(Object source) {
        if (source is DBNull)
            return false;
        else
            return Convert.ToBoolean(source);
    }

    public static decimal ToDecimal(Object source) {
        if (source is DBNull)
            return 0;
        else
            return Convert.ToDecimal(source);
    }

    public static DateTime ToDateTime(Object source)
    {
        // A DBNull date becomes the current time rather than a fixed sentinel, so callers cannot
        // tell it apart from a real value.
        if (source is DBNull)
            return DateTime.Now;
        else
            return Convert.ToDateTime(source);
    }
}
}
