using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using System.Text.RegularExpressions;

namespace Renmenex.Product.Helper
{
    public class Utility
    {
        /// <summary>
        /// Gets the query string.
        /// </summary>
        /// <param name="queryName">Name of the query.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <returns></returns>
        public static string GetQueryString(string queryName, string defaultValue)
        {
            var Request = HttpContext.Current.Request;
            String objValue = defaultValue;

            if (Request.QueryString[queryName] != null && Request.QueryString[queryName] != "")
            {
                objValue = Request.QueryString[queryName];
            }

            return objValue;
        }

        /// <summary>
        /// Gets the query string.
        /// </summary>
        /// <param name="queryName">Name of the query.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <returns></returns>
        public static int GetQueryString(string queryName, int defaultValue)
        {
            int intValue = 0;
            string strValue = GetQueryString(queryName, string.Empty);
            if (string.IsNullOrEmpty(strValue) ||
               !int.TryParse(strValue, out intValue))
            {
                intValue = defaultValue;
            }

            return intValue;
        }

        /// <summary>
        /// Gets the query string.
        /// </summary>
        /// <param name="queryName">Name of the query.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <returns></returns>
        public static decimal GetQueryString(string queryName, decimal defaultValue)
        {
            decimal decimalValue;
            decimalValue = 0;
            string strValue = GetQueryString(queryName, string.Empty);
            if (string.IsNullOrEmpty(strValue) ||
               !decimal.TryParse(strValue, out decimalValue))
            {
                decimalValue = defaultValue;
            }

            return decimalValue;
        }

        /// <summary>
        /// Gets the query string.
        /// </summary>
        /// <param name="queryName">Name of the query.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <returns></returns>
        public static bool GetQueryString(string queryName, bool defaultValue)
        {
            bool boolValue = false;
            string strValue = GetQueryString(queryName, string.Empty);
            if (string.IsNullOrEmpty(strValue) ||
               !bool.TryParse(strValue, out boolValue))
            {
                boolValue = defaultValue;
            }

            return boolValue;
        }

        /// <summary>
        /// Gets the from value.
        /// </summary>
        /// <param name="queryName">Name of the query.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <returns></returns>
        public static string GetForm(string queryName, string defaultValue)
        {
            var Request = HttpContext.Current.Request;
            String objValue = defaultValue;

            if (Request.Form[queryName] != null && Request.Form[queryName] != "")
            {
                objValue = Request.Form[queryName];
            }

            return objValue;
        }

        /// <summary>
        /// Gets the form value.
        /// </summary>
        /// <param name="queryName">Name of the query.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <returns></returns>
        public static int GetForm(string queryName, int defaultValue)
        {
            int intValue = 0;
            string strValue = GetForm(queryName, string.Empty);
            if (string.IsNullOrEmpty(strValue) ||
               !int.TryParse(strValue, out intValue))
            {
                intValue = defaultValue;
            }

            return intValue;
        }


        /// <summary>
        /// Extracts the email.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns></returns>
        public static List<string> ExtractEmail(string data)
        {
            var emails = new List<string>();
            var regex = new Regex(@"\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*",
                RegexOptions.IgnoreCase);
            MatchCollection matches = regex.Matches(data);
            StringBuilder str = new StringBuilder();

            foreach (Match match in matches)
            {
                if (!emails.Contains(match.Value))
                {
                    emails.Add(match.Value);
                }
            }

            return emails;
        }

        /// <summary>
        /// Gets the country suffix.
        /// </summary>
        /// <param name="country">The country.</param>
        /// <returns></returns>
        public static string GetCountrySuffix(string country)
        {
            string countryCode = "CH";
            if (string.IsNullOrEmpty(country)) country = "";
            switch (country.ToLower())
            {
                case "de":
                case "germany":
                case "deutschland":
                    countryCode = "DE";
                    break;
                case "ch":
                case "switzerland":
                case "schweiz":
                    countryCode = "CH";
                    break;
                case "at":
                case "austria":
                case "österreich":
                    countryCode = "AT";
                    break;
            }

            return countryCode;
        }
    }
}
