/*
 * Turns trimmed text into an int or a nullable DateTime. Blank input yields the given default or
 * null. Dates are tried against two lists of exact patterns in turn, both parsed under the current
 * culture. When languageId is below 3 the day-first list is tried first; otherwise the month-first
 * list goes first. Each list also holds year-first patterns.
 */
using System;
using System.Globalization;

namespace Renmenex.ContentProperty.Domain
{
    public class Utility
    {
        public static int ParseInt32(string val, int defaultValue = 0)
        {
            // Null, empty and whitespace-only input all return defaultValue before any parsing is
            // attempted.
            if (string.IsNullOrEmpty(val) || val.Trim() == "") return defaultValue;
            val = val.Trim();
            int _val;
            // With no culture argument, TryParse uses the current culture. Any failure falls back
            // to the default, so "12a" with a default of 5 returns 5, and so does a value above
            // Int32.MaxValue.
            if (!Int32.TryParse(val, out _val)) _val = defaultValue;
            return _val;
        }

        public static DateTime? ParseDate(string strDate, int languageId = 0)
        {
            DateTime? _date = null;
            if (string.IsNullOrEmpty(strDate) || strDate.Trim() == "") return null;
            strDate = strDate.Trim();

            // In these custom patterns "/" and ":" stand for the current culture's date and time
            // separators, and "tt" for its AM/PM designators, so some matches depend on the thread
            // culture.
            string[] dddMMyyy_format = languageId < 3 ?
                ("dd.MM.yyyy,dd.MM.yyyy HH:mm,dd.MM.yyyy HH:mm:ss,d.M.yyyy,d.M.yyyy h:mm,d.M.yyyy HH:mm:ss,d.M.yyyy h:mm:ss,yyyy.MM.dd,yyyy.MM.dd HH:mm,yyyy.MM.dd HH:mm:ss,yyyy.M.d,yyyy.M.d h:mm,yyyy.M.d h:mm:ss,d.M.yyyy h:mm:ss tt,yyyy.M.d h:mm:ss tt"
                    + ",dd-MM-yyyy,dd-MM-yyyy HH:mm,dd-MM-yyyy HH:mm:ss,d-M-yyyy,d-M-yyyy h:mm,d-M-yyyy HH:mm:ss,d-M-yyyy h:mm:ss,yyyy-MM-dd,yyyy-MM-dd HH:mm,yyyy-MM-dd HH:mm:ss,yyyy-M-d,yyyy-M-d h:mm,yyyy-M-d h:mm:ss,d-M-yyyy h:mm:ss tt,yyyy-M-d h:mm:ss tt"
                    + ",dd/MM/yyyy,dd/MM/yyyy HH:mm,dd/MM/yyyy HH:mm:ss,d/M/yyyy,d/M/yyyy h:mm,d/M/yyyy HH:mm:ss,d/M/yyyy h:mm:ss,yyyy/MM/dd,yyyy/MM/dd HH:mm,yyyy/MM/dd HH:mm:ss,yyyy/M/d,yyyy/M/d h:mm,yyyy/M/d h:mm:ss,d/M/yyyy h:mm:ss tt,yyyy/M/d h:mm:ss tt")
                    .Split(',') :
            ("MM-dd-yyyy,MM-dd-yyyy HH:mm,MM-dd-yyyy HH:mm:ss,M-d-yyyy,M-d-yyyy h:mm,M-d-yyyy h:mm:ss,M-d-yyyy h:mm:ss,yyyy-MM-dd,yyyy-MM-dd HH:mm,yyyy-MM-dd HH:mm:ss,yyyy-M-d,yyyy-M-d h:mm,yyyy-M-d h:mm:ss,M-d-yyyy h:mm:ss tt,yyyy-M-d h:mm:ss tt"
                + ",MM/dd/yyyy,MM/dd/yyyy HH:mm,MM/dd/yyyy HH:mm:ss,M/d/yyyy,M/d/yyyy h:mm,M/d/yyyy HH:mm:ss,M/d/yyyy h:mm:ss,yyyy/MM/dd,yyyy/MM/dd HH:mm,yyyy/MM/dd HH:mm:ss,yyyy/M/d,yyyy/M/d h:mm,yyyy/M/d h:mm:ss,M/d/yyyy h:mm:ss tt,yyyy/M/d h:mm:ss tt"
                + ",MM.dd.yyyy,MM.dd.yyyy HH:mm,MM.dd.yyyy HH:mm:ss,M.d.yyyy,M.d.yyyy h:mm,M.d.yyyy HH:mm:ss,M.d.yyyy h:mm:ss,yyyy.MM.dd,yyyy.MM.dd HH:mm,yyyy.MM.dd HH:mm:ss,yyyy.M.d,yyyy.M.d h:mm,yyyy.M.d h:mm:ss,M.d.yyyy h:mm:ss tt,yyyy.M.d h:mm:ss tt")
                .Split(',');
            DateTime tmpDate;
            // The first pattern in the array that fits the whole string wins. For example,
            // "03.04.2024" becomes 3 April when languageId is below 3 and 4 March otherwise,
            // because the first list decides ambiguous dates.
            if (DateTime.TryParseExact(strDate.Trim(), dddMMyyy_format, CultureInfo.CurrentCulture, DateTimeStyles.None, out tmpDate))
            {
                _date = tmpDate;
            }
            else
            {
                // This second pass uses the opposite day/month order. So "13.05.2024" with
                // languageId 5 fails the month-first pass, since there is no month 13, and parses
                // here as 13 May.
                string[] MMddyyy_format = 
                     languageId < 3 ?
                    ("MM-dd-yyyy,MM-dd-yyyy HH:mm,MM-dd-yyyy HH:mm:ss,M-d-yyyy,M-d-yyyy h:mm,M-d-yyyy h:mm:ss,M-d-yyyy h:mm:ss,yyyy-MM-dd,yyyy-MM-dd HH:mm,yyyy-MM-dd HH:mm:ss,yyyy-M-d,yyyy-M-d h:mm,yyyy-M-d h:mm:ss,M-d-yyyy h:mm:ss tt,yyyy-M-d h:mm:ss tt"
                        + ",MM/dd/yyyy,MM/dd/yyyy HH:mm,MM/dd/yyyy HH:mm:ss,M/d/yyyy,M/d/yyyy h:mm,M/d/yyyy HH:mm:ss,M/d/yyyy h:mm:ss,yyyy/MM/dd,yyyy/MM/dd HH:mm,yyyy/MM/dd HH:mm:ss,yyyy/M/d,yyyy/M/d h:mm,yyyy/M/d h:mm:ss,M/d/yyyy h:mm:ss tt,yyyy/M/d h:mm:ss tt"
                        + ",MM.dd.yyyy,MM.dd.yyyy HH:mm,MM.dd.yyyy HH:mm:ss,M.d.yyyy,M.d.yyyy h:mm,M.d.yyyy HH:mm:ss,M.d.yyyy h:mm:ss,yyyy.MM.dd,yyyy.MM.dd HH:mm,yyyy.MM.dd HH:mm:ss,yyyy.M.d,yyyy.M.d h:mm,yyyy.M.d h:mm:ss,M.d.yyyy h:mm:ss tt,yyyy.M.d h:mm:ss tt")
                        .Split(',') :
                       ("dd.MM.yyyy,dd.MM.yyyy HH:mm,dd.MM.yyyy HH:mm:ss,d.M.yyyy,d.M.yyyy h:mm,d.M.yyyy HH:mm:ss,d.M.yyyy h:mm:ss,yyyy.MM.dd,yyyy.MM.dd HH:mm,yyyy.MM.dd HH:mm:ss,yyyy.M.d,yyyy.M.d h:mm,yyyy.M.d h:mm:ss,d.M.yyyy h:mm:ss tt,yyyy.M.d h:mm:ss tt"
                        + ",dd-MM-yyyy,dd-MM-yyyy HH:mm,dd-MM-yyyy HH:mm:ss,d-M-yyyy,d-M-yyyy h:mm,d-M-yyyy HH:mm:ss,d-M-yyyy h:mm:ss,yyyy-MM-dd,yyyy-MM-dd HH:mm,yyyy-MM-dd HH:mm:ss,yyyy-M-d,yyyy-M-d h:mm,yyyy-M-d h:mm:ss,d-M-yyyy h:mm:ss tt,yyyy-M-d h:mm:ss tt"
                        + ",dd/MM/yyyy,dd/MM/yyyy HH:mm,dd/MM/yyyy HH:mm:ss,d/M/yyyy,d/M/yyyy h:mm,d/M/yyyy HH:mm:ss,d/M/yyyy h:mm:ss,yyyy/MM/dd,yyyy/MM/dd HH:mm,yyyy/MM/dd HH:mm:ss,yyyy/M/d,yyyy/M/d h:mm,yyyy/M/d h:mm:ss,d/M/yyyy h:mm:ss tt,yyyy/M/d h:mm:ss tt")
                        .Split(',');

                DateTime.TryParseExact(strDate.Trim(), MMddyyy_format, CultureInfo.CurrentCulture, DateTimeStyles.None, out tmpDate);
                _date = tmpDate;
            }

            return _date;
        }
    }
}
