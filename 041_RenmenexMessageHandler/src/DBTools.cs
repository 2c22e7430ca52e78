using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Text;

namespace Renmenex.MessageHandler
{
    /// <summary>
    /// Static helpers for reading the connection string and turning database values into CLR
    /// values, where DBNull maps to a fixed default instead of throwing.
    /// </summary>
    public class DBTools
    {
        #region Constructor
        public DBTools()
        {
        }
        #endregion

        #region Properties
        /// <summary>
        /// Appends a semicolon to the "DSN" app setting, so a value of "Server=x;Database=y"
        /// becomes "Server=x;Database=y;". When the key is missing the result is just ";".
        /// </summary>
        public static string DSN
        {
            get
            {
                return ConfigurationManager.AppSettings["DSN"] + ";";
            }
        }

        /// <summary>
        /// An empty string becomes DBNull so the column is stored as NULL. Any other text must
        /// parse as an Int32, otherwise Convert throws FormatException or OverflowException. A null
        /// argument is not equal to "" and converts to 0.
        /// </summary>
        public static object ConvToDBInt(string txtvalue)
        {
            if (txtvalue != "")
            {
                return Convert.ToInt32(txtvalue);
            }
            else
            {
                return DBNull.Value;
            }
        }
        #endregion

        //----------------------------------------------------
        // ToInt32
        //
        // Converts a value to a integer value.  If the value
        // is a database null, the value returned is 0.
        //
        public static Int32 ToInt32(object source)
        {
            // Only DBNull is mapped to 0. A C# null also gives 0 through Convert, and non-numeric
            // text throws.
            if (source is DBNull)
                return (0);
            else
                return Convert.ToInt32(source);
        }

        //----------------------------------------------------
        // ToDouble
        //
        // Converts a value to a double value.  If the value
        // is a database null, the value returned is 0.
        //
        public static double ToDouble(object source)
        {
            if (source is DBNull)
                return (0);
            else
                return Convert.ToDouble(source);
        }

        //----------------------------------------------------
        // ToString
        //
        // Converts a value to a string.  If the value
        // is null or a database null, the value returned
        // is an empty string "".
        //
        public static string ToString(object source)
        {
            // A C# null and DBNull both give an empty string, so callers can compare against ""
            // without null checks.
            if (source == null)
                return ("");
            else if (source is DBNull)
                return (String.Empty);
            else
                return source.ToString();
        }

        //----------------------------------------------------
        // ToBoolean
        //
        // Converts a value to a boolean value.  If the value
        // is a database null, the value returned is false.
        //
        public static Boolean ToBoolean(object source)
        {
            if (source is DBNull)
                return (false);
            else
                return Convert.ToBoolean(source);
        }

        //----------------------------------------------------
        // ToDecimal
        //
        // Converts a value to a Decimal value.  If the value
        // is a database null, the value returned is 0.
        //
        public static Decimal ToDecimal(object source)
        {
            if (source is DBNull)
                return (Decimal.Zero);
            else
                return Convert.ToDecimal(source);
        }

        //----------------------------------------------------
        // ToDateTime
        //
        // Converts a value to a DateTime value.  If the value
        // is a database null, the value returned is
        // DateTime.Now.
        //
        public static DateTime ToDateTime(object source)
        {
            // A NULL date becomes the current local time, not a fixed sentinel. Two reads of the
            // same NULL column therefore give different values.
            if (source is DBNull)
                return (DateTime.Now);
            else
                return Convert.ToDateTime(source);
        }

        /// <summary>
        /// Returns "" for null or empty input. Otherwise the UTF-8 bytes are Base64-encoded, so
        /// "hi" gives "aGk=".
        /// </summary>
        public static string Base64Encode(string data)
        {
            String encodedData = "";
            if (data != null && !String.IsNullOrEmpty(data))
            {
                try
                {
                    byte[] encodedDataAsBytes 
                        = new byte[data.Length+1];

                    // This assignment replaces the array allocated just above, so that
                    // allocation's size has no effect.
                    encodedDataAsBytes = System.Text.Encoding.UTF8.GetBytes(data);

                    encodedData = Convert.ToBase64String(encodedDataAsBytes);
                }
                catch (ArgumentNullException)
                {

                }
            }
            return encodedData;
        }

        /// <summary>
        /// Only ArgumentNullException is caught, so null input returns "". Malformed Base64 raises
        /// FormatException to the caller.
        /// </summary>
        public static string Base64Decode2(string data)
        {
            String returnValue = "";
            try
            {
                byte[] encodedDataAsBytes = System.Convert.FromBase64String(data);
                returnValue = System.Text.Encoding.UTF8.GetString(encodedDataAsBytes); 
            }
            catch (ArgumentNullException)
            {
            	
            }
            return returnValue;
        }
    }
}
