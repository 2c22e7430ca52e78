// SQL Server stand-in: the T-SQL functions that the given SQL calls, as SQLite functions on each connection.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    static class Functions
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        static bool Null(object v) => v == null || v is DBNull;
        static string Date(DateTime d) => d.ToString(Conv.DateFormat, Inv);

        public static void Register(SqliteConnection c)
        {
            c.CreateFunction("GETDATE", () => Date(DateTime.Now));
            c.CreateFunction("GETUTCDATE", () => Date(DateTime.UtcNow));
            c.CreateFunction("NEWID", () => Guid.NewGuid().ToString().ToUpperInvariant());
            c.CreateFunction("LEN", (object s) => Null(s) ? null : (object)(long)Conv.ToStr(s).TrimEnd(' ').Length);
            c.CreateFunction("CHARINDEX", (object[] a) =>
                Null(a[0]) || Null(a[1]) ? null : (object)(long)(Conv.ToStr(a[1]).IndexOf(Conv.ToStr(a[0]),
                    a.Length > 2 && !Null(a[2]) ? Math.Max(0, (int)Conv.ToLong(a[2]) - 1) : 0, StringComparison.OrdinalIgnoreCase) + 1));
            c.CreateFunction("YEAR", (object d) => Null(d) ? null : (object)(long)Conv.ToDate(d).Year);
            c.CreateFunction("MONTH", (object d) => Null(d) ? null : (object)(long)Conv.ToDate(d).Month);
            c.CreateFunction("DAY", (object d) => Null(d) ? null : (object)(long)Conv.ToDate(d).Day);
            c.CreateFunction("DATEPART", (string p, object d) => Null(d) ? null : (object)Part(p, Conv.ToDate(d)));
            c.CreateFunction("DATEADD", (string p, object n, object d) => Null(n) || Null(d) ? null : Date(Add(p, Conv.ToDate(d), Conv.ToLong(n))));
            c.CreateFunction("DATEDIFF", (string p, object a, object b) => Null(a) || Null(b) ? null : (object)Diff(p, Conv.ToDate(a), Conv.ToDate(b)));
            // LEFT(s, n) and RIGHT(s, n) (SQLite reads LEFT and RIGHT as join words: the batch names them T_LEFT, T_RIGHT)
            c.CreateFunction("T_LEFT", (object s, object n) => Null(s) || Null(n) ? null : (object)Conv.ToStr(s).Substring(0, (int)Math.Min(Conv.ToStr(s).Length, Math.Max(0, Conv.ToLong(n)))));
            // A negative length gives an empty string here in both T_LEFT and T_RIGHT, where SQL
            // Server's LEFT and RIGHT raise an error.
            c.CreateFunction("T_RIGHT", (object s, object n) => Null(s) || Null(n) ? null : (object)Conv.ToStr(s).Substring(Conv.ToStr(s).Length - (int)Math.Min(Conv.ToStr(s).Length, Math.Max(0, Conv.ToLong(n)))));
            c.CreateFunction("CONVERT", (object[] a) => Convert((string)a[0], a[1], a.Length > 2 && !Null(a[2]) ? (int)Conv.ToLong(a[2]) : 0));
            // x LIKE p (SQLite calls like(p, x)) with T-SQL's patterns: [...] is a set of characters, as "[_]" a literal "_"
            c.CreateFunction("like", (object p, object x) => Null(p) || Null(x) ? null
                : (object)Regex.IsMatch(Conv.ToStr(x), Like(Conv.ToStr(p)), RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant));
        }

        static string Like(string p)
        {
            var r = new StringBuilder("^");
            for (int i = 0; i < p.Length; i++)
            {
                int end = p[i] == '[' && i + 2 < p.Length ? p.IndexOf(']', i + 2) : -1;
                if (p[i] == '%') r.Append(".*");
                else if (p[i] == '_') r.Append('.');
                else if (end > 0) { r.Append('[').Append(p.Substring(i + 1, end - i - 1).Replace("\\", "\\\\")).Append(']'); i = end; }
                else r.Append(Regex.Escape(p[i].ToString()));
            }
            return r.Append('$').ToString();
        }

        static string Unit(string p)
        {
            switch (p.ToLowerInvariant())
            {
                case "year": case "yy": case "yyyy": return "year";
                case "month": case "mm": case "m": return "month";
                case "day": case "dd": case "d": case "dayofyear": case "dy": case "y": return "day";
                case "week": case "wk": case "ww": return "week";
                case "hour": case "hh": return "hour";
                case "minute": case "mi": case "n": return "minute";
                case "second": case "ss": case "s": return "second";
                case "millisecond": case "ms": return "ms";
                case "weekday": case "dw": return "weekday";
                // quarter, microsecond and nanosecond, which SQL Server accepts, throw here like
                // any other datepart not listed.
                default: throw new ArgumentException("datepart " + p + " is not supported");
            }
        }

        static long Part(string p, DateTime d)
        {
            switch (Unit(p))
            {
                // For y and dy, DATEPART gives the day of the month here, where SQL Server gives
                // the day of the year for both; only dayofyear gives that here.
                case "year": return d.Year; case "month": return d.Month; case "day": return p.StartsWith("d", StringComparison.OrdinalIgnoreCase) && p.Length > 2 ? d.DayOfYear : d.Day;
                case "week": return Inv.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday);
                case "hour": return d.Hour; case "minute": return d.Minute; case "second": return d.Second; case "ms": return d.Millisecond;
                // Sunday is always 1 here, as in SQL Server only while DATEFIRST is 7; SET
                // DATEFIRST changes nothing.
                default: return (long)d.DayOfWeek + 1;
            }
        }

        static DateTime Add(string p, DateTime d, long n)
        {
            switch (Unit(p))
            {
                case "year": return d.AddYears((int)n); case "month": return d.AddMonths((int)n); case "week": return d.AddDays(7 * n);
                case "hour": return d.AddHours(n); case "minute": return d.AddMinutes(n); case "second": return d.AddSeconds(n);
                case "ms": return d.AddMilliseconds(n); default: return d.AddDays(n);
            }
        }

        /// <summary>Boundaries crossed between a and b, as T-SQL counts them.</summary>
        static long Diff(string p, DateTime a, DateTime b)
        {
            switch (Unit(p))
            {
                case "year": return b.Year - a.Year;
                case "month": return (b.Year - a.Year) * 12 + b.Month - a.Month;
                case "week": return ((b.Date - a.Date).Days + (int)a.DayOfWeek - (int)b.DayOfWeek) / 7;
                case "hour": return (long)(Trunc(b, TimeSpan.TicksPerHour) - Trunc(a, TimeSpan.TicksPerHour)).TotalHours;
                case "minute": return (long)(Trunc(b, TimeSpan.TicksPerMinute) - Trunc(a, TimeSpan.TicksPerMinute)).TotalMinutes;
                case "second": return (long)(Trunc(b, TimeSpan.TicksPerSecond) - Trunc(a, TimeSpan.TicksPerSecond)).TotalSeconds;
                case "ms": return (long)(b - a).TotalMilliseconds;
                default: return (b.Date - a.Date).Days;
            }
        }

        static DateTime Trunc(DateTime d, long unit) => new DateTime(d.Ticks - d.Ticks % unit);

        static readonly Dictionary<int, string> Styles = new Dictionary<int, string> {
            { 101, "MM/dd/yyyy" }, { 103, "dd/MM/yyyy" }, { 104, "dd.MM.yyyy" }, { 105, "dd-MM-yyyy" }, { 108, "HH:mm:ss" },
            { 13, "dd MMM yyyy HH:mm:ss:fff" }, { 112, "yyyyMMdd" }, { 120, "yyyy-MM-dd HH:mm:ss" }, { 126, "yyyy-MM-ddTHH:mm:ss.fff" } };

        /// <summary>CONVERT(type, value[, style]) for the types and date styles the SQL uses.</summary>
        static object Convert(string type, object v, int style)
        {
            if (Null(v)) return null;
            var t = type.ToLowerInvariant(); int paren = t.IndexOf('(');
            var name = paren < 0 ? t : t.Substring(0, paren);
            if (name.Contains("int") || name == "bit") { var l = Conv.ToLong(v); return name == "bit" ? (l != 0 ? 1L : 0L) : l; }
            if (name == "decimal" || name == "numeric" || name == "money" || name == "float" || name == "real") return Conv.ToDouble(v);
            if (name.Contains("date")) return Date(v is string text && Styles.TryGetValue(style, out var sf)
                && DateTime.TryParseExact(text.Trim(), new[] { sf, sf + " HH:mm:ss" }, Inv, DateTimeStyles.None, out var parsed) ? parsed : Conv.ToDate(v));
            string s;
            // A string is parsed and written out again in the style, where SQL Server ignores the
            // style when the value being converted is a string.
            if (style != 0 && v is string ds && DateTime.TryParse(ds, Inv, DateTimeStyles.None, out var d))
            {
                s = Styles.TryGetValue(style, out var f) ? d.ToString(f, Inv) : Date(d);
            }
            else s = Conv.ToStr(v);
            // Without a length in the type name nothing is cut, where SQL Server cuts
            // CONVERT(varchar, x) to 30 characters.
            if (paren > 0 && int.TryParse(t.Substring(paren + 1).TrimEnd(')'), out var len) && s.Length > len) s = s.Substring(0, len);
            return s;
        }
    }
}
