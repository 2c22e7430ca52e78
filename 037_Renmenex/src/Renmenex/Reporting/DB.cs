/*
 * Converts values read from database results or form input into .NET types and display strings,
 * substituting defaults such as 0, false, the empty string or DateTime.MinValue when a value is
 * DBNull, null or unparseable. The connection string and provider name are read from appSettings
 * on each access. Date checks go through Utility.ValidateDate, which normalizes digit-only input
 * to dd.MM.yyyy before parsing. IsDate then limits the result to the SQL Server datetime range,
 * and DateToShort, ToDateTimeString, ToShortDateTime and Utility.CreateParam call IsDate before
 * converting. The last two methods convert between a minute count and a two-digit HH:mm string.
 */
using System;
using System.Configuration;

namespace Renmenex.Reporting
{
    public class DB
    {

        /// <summary>
        /// Reads the "DSN" appSettings entry; AppSettings returns null when the key is absent, so
        /// callers get null rather than an exception.
        /// </summary>
        public static string ConStr
        {
            get
            {
                return ConfigurationManager.AppSettings["DSN"];
            }
        }

        public static string ProviderName
        {
            get
            {
                return ConfigurationManager.AppSettings["ProviderName"];
            }
        }

        /// <summary>
        /// Konvertiert einen Datenbank object nach Int32
        /// Wenn nicht möglich is der Wert 0
        /// </summary>
        public static int ToInt32(object source)
        {
            // TryParse writes 0 into retValue when parsing fails. So DBNull (whose ToString is
            // empty), "12a" and a decimal string such as "3.5" all yield 0.
            int retValue = 0;

            if (source != null)
            {
                int.TryParse(source.ToString(), out retValue);
            }

            return retValue;
        }

        /// <summary>
        /// Konvertiert einen Datenbank object nach Int32
        /// Wenn nicht möglich is der Wert 0
        /// </summary>
        public static int ToInt32(object source, int defaultvalue)
        {
            // defaultvalue survives only for a null source. For any non-null source the result is
            // whatever TryParse writes, which is 0 when parsing fails, so "abc" returns 0 here,
            // not defaultvalue.
            int retValue = defaultvalue;

            if (source != null)
            {
                int.TryParse(source.ToString(), out retValue);
            }

            return retValue;
        }

        /// <summary>
        /// There is no null check here, so source must be non-null. DBNull gives an empty string
        /// and therefore 0, as does any text outside the Int64 range.
        /// </summary>
        public static Int64 ToInt64(object source)
        {
            Int64 retValue = 0;

            Int64.TryParse(source.ToString(), out retValue);

            return retValue;
        }

        /// <summary>
        /// Parsing follows the current thread culture's decimal and group separators. Failure or
        /// DBNull yields 0, and source must be non-null.
        /// </summary>
        public static float ToFloat(object source)
        {
            float retValue = 0;

            float.TryParse(source.ToString(), out retValue);

            return retValue;
        }

        /// <summary>
        /// Same rules as ToFloat: culture-dependent parsing, 0 on failure or DBNull, and a non-null
        /// source is required.
        /// </summary>
        public static double ToDouble(object source)
        {
            double retValue = 0;

            double.TryParse(source.ToString(), out retValue);

            return retValue;
        }
        /// <summary>
        /// Maps null, DBNull, DateTime.MinValue and a boxed Int32 zero to the empty string, so an
        /// unset date or a zero id shows as a blank field.
        /// </summary>
        public static string ToString(object source)
        {

            if (source == null || source is DBNull)
            {
                return string.Empty;
            }
            
            // The DateTime check round-trips through the value's own string form; a boxed MinValue
            // parses back to MinValue and is blanked.
            if (typeof(System.DateTime).IsAssignableFrom(source.GetType()) && DateTime.Parse(source.ToString()) == DateTime.MinValue)
            {
                return string.Empty;
            }

            // Only a boxed Int32 is blanked; an Int64 or decimal 0 still returns "0".
            // ConvertIntToTime relies on this blanking and pads "" back to "00".
            if (typeof(Int32).IsAssignableFrom(source.GetType()) && Int32.Parse(source.ToString()) == 0)
            {
                return string.Empty;
            }
            
            return source.ToString();
        }

        /// <summary>
        /// Konvertiert einen DB Object zu einem bool
        /// (Getestet)
        /// </summary>
        public static bool ToBoolean(object source)
        {
            // Convert.ToBoolean treats a non-zero number as true and accepts the strings
            // "True"/"False" in any case; other strings throw FormatException, and a null source
            // gives false.
            if (source is DBNull)
            {
                return false;
            }

            return Convert.ToBoolean(source);
        }

        /// <summary>
        /// Konvertiert einen DB object nach Decimal
        /// Bei DBNull ist der Wert 0
        /// </summary>
        public static decimal ToDecimal(object source)
        {
            // Convert.ToDecimal returns 0 for null as well, parses strings in the current culture
            // and throws on non-numeric text.
            if (source is DBNull)
            {
                return 0;
            }
            return Convert.ToDecimal(source);
        }

        /// <summary>
        /// Konvertiert einen DB object nach Datetime
        /// Wenn DateTime.MinValue is das Feld aus der DB NULL
        /// </summary>
        public static DateTime ToDateTime(object source)
        {
            DateTime value;
            // Trimming lets padded char columns parse. On failure the result is MinValue, which
            // DB.ToString later renders as empty; a null source throws.
            if (DateTime.TryParse(source.ToString().Trim(), out value))
            {
                return value;
            }

            return DateTime.MinValue;
        }

        /// <summary>
        /// Liefert true wenn das Datum POSITIV konvertiert werden konnte
        /// </summary>
        public static bool IsDate(object source)
        {
            // Normalizes through Utility.ValidateDate first, which returns "0" for anything
            // unparseable, so "0" is the failure marker. For example, "010224" becomes "01.02.24"
            // and, in a day-first culture, "01.02.2024". Any time part is dropped at this step.
            source = Utility.ValidateDate(source.ToString());

            if (source.ToString() == "0")
            {
                return false;
            }

            DateTime value;
            if (DateTime.TryParse(source.ToString(), out value))
            {
                // SqlDateTime spans 1 Jan 1753 to 31 Dec 9999. The bounds are built through their
                // string form, so they parse in the same culture as the value.
                DateTime startdate = DateTime.Parse(System.Data.SqlTypes.SqlDateTime.MinValue.ToString());
                DateTime enddate = DateTime.Parse(System.Data.SqlTypes.SqlDateTime.MaxValue.ToString());

                if (value >= startdate && value <= enddate)
                {
                    return true;
                }

                return false;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Liefert true wenn a Time POSITIV konvertiert werden konnte
        /// </summary>
        public static bool IsTime(object source)
        {
            // Today's short date is prefixed so that a bare time such as "14:30" is checked as a
            // full date-time string. Since only the date part survives ValidateDate, the call
            // succeeds whenever the combined string parses.
            if (IsDate(DateTime.Now.ToShortDateString() + " " + source.ToString()))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Funktion die Typnamen zu echten Typen konvertiert
        /// </summary>
        /// <returns>Typ (zB: bool, string, int, datetime)</returns>
        public static object GetType(object type)
        {
            // Only these seven full type names map to a Type. Any other name, including short
            // forms such as "int", returns null, and the result is typed object, so callers must
            // cast it.
            Type retValue = null;

            switch (type.ToString())
            {
                case "System.String":
                    retValue = typeof(String);
                    break;
                case "System.Int16":
                    retValue = typeof(Int16);
                    break;
                case "System.Int32":
                    retValue = typeof(Int32);
                    break;
                case "System.Int64":
                    retValue = typeof(Int64);
                    break;
                case "System.Double":
                    retValue = typeof(Double);
                    break;
                case "System.DateTime":
                    retValue = typeof(DateTime);
                    break;
                case "System.Boolean":
                    retValue = typeof(Boolean);
                    break;
            }

            return retValue;
        }

        public static string DateToShort(object source)
        {
            // Returns empty when IsDate rejects the value, which includes dates outside the SQL
            // Server datetime range.
            if (IsDate(source))
            {
                // source may be a boxed DateTime or a date string; both are parsed here.
                return ToDateTime(source).ToShortDateString();
            }

            return string.Empty;
        }

        /// <summary>
        /// Renders the value with the current culture's general date-time format when IsDate
        /// accepts it, otherwise the empty string.
        /// </summary>
        public static string ToDateTimeString(object source)
        {
            if (IsDate(source))
            {
                if (ToDateTime(source) != DateTime.MinValue || ToDateTime(source) != DateTime.MaxValue)
                {
                    return ToDateTime(source).ToString();
                }
                else
                {
                    return string.Empty;
                }
            }

            return string.Empty;
        }

        public static string ToShortDateTime(object source)
        {
            if (IsDate(source))
            {
                // Parses the original source string rather than the normalized text IsDate
                // checked. It formats with the culture's short date and short time patterns, e.g.
                // "dd.MM.yyyy HH:mm" under de-DE.
                DateTime dt = DateTime.Parse(source.ToString());
                
                return string.Format("{0:" + Utility.GetCurrentDateTimeFormat() +"}", dt);
            }

            return string.Empty;
        }



        /// <summary>
        /// Konvertiert int nach hh.:mm
        /// </summary>
        /// <param name="source">Minuten</param>
        /// <returns>HH:mm</returns>
        public static string ConvertIntToTime(object source)
        {
            // Expects a boxed int; any other type makes the cast throw, and the catch returns
            // empty. Example: 135 gives 2 hours and 135 − 120 = 15 minutes, so "02:15". For 60,
            // minutes are 0, which DB.ToString blanks to "" and the padding turns into "01:00".
            try
            {
                string stunden = ToString(((int)source / 60));
                string minuten = ToString(((int)source - (DB.ToInt32(stunden) * 60)));

                if (stunden.Length == 0)
                {
                    stunden = "00";
                }
                else if (stunden.Length == 1)
                {
                    stunden = "0" + stunden;
                }

                if (minuten.Length == 0)
                {
                    minuten = "00";
                }
                else if (minuten.Length == 1)
                {
                    minuten = "0" + minuten;
                }


                return stunden + ":" + minuten;
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// string HH:mm nach Int Konvertieren
        /// </summary>
        /// <param name="source">HH:mm</param>
        /// <returns>Minuten</returns>
        public static int ConvertTimeToInt(object source)
        {
            try
            {
                // Assumes a fixed HH:mm layout, with hours in characters 0–1 and minutes in 3–4.
                // "07:45" gives 7·60 + 45 = 465. A string shorter than five characters throws in
                // Substring and returns 0, and a non-numeric part counts as 0.
                return (DB.ToInt32(source.ToString().Substring(0, 2)) * 60) + DB.ToInt32(source.ToString().Substring(3, 2));
            }
            catch
            {
                return 0;
            }

        }
    }
}
