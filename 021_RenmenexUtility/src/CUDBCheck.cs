/*
 * Turns a string of ids separated by commas or spaces into a comma-joined list of integers,
 * dropping any token that int.TryParse rejects, such as text or values beyond the Int32 range.
 */
using System;
using System.Web;
using System.Data.SqlClient;
using System.Data.Odbc;
namespace Renmenex.Utility
{
    public class CUDBCheck
    {
        public static string __IntArray(string str)
        {
            string[] tIds = str.Split((", " +
                                       "").ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            int tResult;
            str = "";
            foreach (string t in tIds)
                if (int.TryParse(t, out tResult))
                    str = str + tResult.ToString() + ",";
            // Example: "4, x 7,,2" gives "4,7,2"; if no token parses, the result is an empty
            // string.
            str = str.TrimEnd(",".ToCharArray());
            return str;
        }
    }
}
