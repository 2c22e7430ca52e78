/*
 * Reads and rewrites parts of the current ASP.NET request: its address, its query string values,
 * the language encoded in the path and a per-session step counter. Each method checks
 * HttpContext.Current and falls back to an empty string, a default value or no action when there
 * is no request. GetLanguageCode feeds GetCurrentLanguagePath and LabelHelper. SetLatestStep and
 * GetLatestStep share the "LatestStep" session value, and GetStepUrl rebuilds the current URL with
 * a changed step parameter.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Data.SqlClient;

namespace Renmenex.Helper
{
    public class UrlHelper
    {
        #region Url Methods

        public static string GetCurrentDomainAndPathUrl()
        {
            string currentDomainAndPathUrl = "";
            if (HttpContext.Current != null)
            {
                HttpContext context = HttpContext.Current;
                currentDomainAndPathUrl = context.Request.Url.AbsoluteUri;
                currentDomainAndPathUrl = currentDomainAndPathUrl.Remove(currentDomainAndPathUrl.LastIndexOf(@"/", StringComparison.OrdinalIgnoreCase));
            }
            return currentDomainAndPathUrl;
        }

        public static string GetCurrentDomainUrl()
        {
            string domainUrl = "";
            if (HttpContext.Current != null)
            {
                HttpContext context = HttpContext.Current;
                domainUrl = context.Request.Url.GetLeftPart(UriPartial.Authority);
            }
            return domainUrl;
        }

        public static int GetLanguageCode()
        {
            string pathUrl = GetCurrentDomainAndPathUrl() + @"/";
            // IndexOf must be above 0, which an absolute URI always meets because it starts with
            // the scheme. The checks run as deu, fra, ita, eng, and the first hit wins.
            if (pathUrl.IndexOf(@"/deu/", StringComparison.OrdinalIgnoreCase) > 0)
            {
                return 0;
            }
            if (pathUrl.IndexOf(@"/fra/", StringComparison.OrdinalIgnoreCase) > 0)
            {
                return 1;
            }
            if (pathUrl.IndexOf(@"/ita/", StringComparison.OrdinalIgnoreCase) > 0)
            {
                return 2;
            }
            if (pathUrl.IndexOf(@"/eng/", StringComparison.OrdinalIgnoreCase) > 0)
            {
                return 3;
            }

            // With no language folder, the "Lang" query value is used if it parses as an int, with
            // no range check; otherwise the result is 0.
            return GetQueryString("Lang", 0);
        }

        /// <summary>
        /// A missing, empty or non-numeric value, e.g. "?step=abc", gives defaultValue, because
        /// TryParse fails on it.
        /// </summary>
        public static int GetQueryString(string queryString, int defaultValue)
        {
            int value = defaultValue;
            if (!int.TryParse(GetQueryString(queryString, string.Empty), out value))
            {
                value = defaultValue;
            }
            return value;
        }

        /// <summary>
        /// Returns the value as ASP.NET decoded it. A key present with an empty value returns ""
        /// rather than defaultValue.
        /// </summary>
        public static string GetQueryString(string queryString, string defaultValue)
        {
            if (HttpContext.Current != null)
            {
                HttpContext context = HttpContext.Current;
                if (context.Request.QueryString[queryString] != null)
                {
                    return context.Request.QueryString[queryString];
                }
            }
            return defaultValue;
        }

        /// <summary>
        /// Request.QueryString is a read-only NameValueCollection, so the non-public IsReadOnly
        /// flag is switched off through reflection, the key removed and the flag restored. Only a
        /// key with a non-empty value is removed. The change affects this request's collection
        /// only.
        /// </summary>
        public static void RemoveQueryString(string queryString)
        {
            if (HttpContext.Current != null)
            {
                HttpContext context = HttpContext.Current;
                if (context.Request.QueryString[queryString] != null)
                {
                    System.Reflection.PropertyInfo isreadonly = typeof(System.Collections.Specialized.NameValueCollection).GetProperty("IsReadOnly", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
                    isreadonly.SetValue(context.Request.QueryString, false, null);
                    if (!string.IsNullOrEmpty(context.Request.QueryString[queryString]))
                    {
                        context.Request.QueryString.Remove(queryString);
                    }
                    isreadonly.SetValue(context.Request.QueryString, true, null);
                }
            }
        }

        /// <summary>
        /// Uses the same IsReadOnly toggle. A key whose current value is non-empty is overwritten
        /// with Set; otherwise the value is added with Add.
        /// </summary>
        public static void SetQueryString(string queryString, string value)
        {
            if (HttpContext.Current != null)
            {
                HttpContext context = HttpContext.Current;
                if (context.Request.QueryString != null)
                {
                    System.Reflection.PropertyInfo isreadonly = typeof(System.Collections.Specialized.NameValueCollection).GetProperty("IsReadOnly", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
                    isreadonly.SetValue(context.Request.QueryString, false, null);
                    if (!string.IsNullOrEmpty(context.Request.QueryString[queryString]))
                    {
                        context.Request.QueryString.Set(queryString, value);
                    }
                    else
                    {
                        context.Request.QueryString.Add(queryString, value);
                    }
                    isreadonly.SetValue(context.Request.QueryString, true, null);
                }
            }
        }

        #endregion Url Methods

        #region Languge Methods

        /// <summary>
        /// Maps the code from GetLanguageCode back to its folder name. Any other code, e.g. from
        /// ?Lang=7, falls back to "deu", the same folder as code 0.
        /// </summary>
        public static string GetCurrentLanguagePath()
        {
            int code = GetLanguageCode();
            switch (code)
            {
                case 0:
                    return "deu";
                case 1:
                    return "fra";
                case 2:
                    return "ita";
                case 3:
                    return "eng";
                default:
                    return "deu";
            }
        }

        #endregion Languge Methods

        #region Sequence Steps Methods

        /// <summary>
        /// Stores the furthest step reached in session "LatestStep" and only ever raises it: with 3
        /// stored, SetLatestStep(2) keeps 3 and SetLatestStep(5) stores 5. Values below 1 count as
        /// 1. Without a session nothing is stored.
        /// </summary>
        public static void SetLatestStep(int latestStep)
        {
            if (latestStep < 1)
            {
                latestStep = 1;
            }
            if (HttpContext.Current != null && HttpContext.Current.Session != null)
            {
                HttpContext context = HttpContext.Current;
                int previousLatestStep = 1;
                if (context.Session["LatestStep"] != null)
                {
                    // If the stored value does not parse, TryParse sets previousLatestStep to 0,
                    // so any new step overwrites it.
                    int.TryParse(context.Session["LatestStep"].ToString(), out previousLatestStep);
                }
                if (latestStep > previousLatestStep)
                {
                    context.Session["LatestStep"] = latestStep;
                }
            }
        }

        /// <summary>
        /// Returns the larger of the session value (1 if absent) and the "step" query value (1 if
        /// absent or not numeric), e.g. session 3 with ?step=5 gives 5.
        /// </summary>
        public static int GetLatestStep()
        {
            int latestStep = 1;
            if (HttpContext.Current != null && HttpContext.Current.Session != null)
            {
                HttpContext context = HttpContext.Current;
                if (context.Session["LatestStep"] != null)
                {
                    int.TryParse(context.Session["LatestStep"].ToString(), out latestStep);
                }
            }

            int currentStep = UrlHelper.GetQueryString("step", 1);
            if (latestStep < currentStep)
            {
                return currentStep;
            }
            else
            {
                return latestStep;
            }
        }

        public static string GetNextStepUrl(int currentStep, string stepKey)
        {
            return GetStepUrl(currentStep + 1, stepKey);
        }

        public static string GetPrevStepUrl(int currentStep, string stepKey)
        {
            // From step 1 this asks for step 0, which GetStepUrl turns into 1; negative values are
            // passed through unchanged.
            return GetStepUrl(currentStep - 1, stepKey);
        }

        /// <summary>
        /// Rebuilds the current address with stepKey set to currentStep and every other query value
        /// kept as it is. Values are URL-encoded again.
        /// </summary>
        public static string GetStepUrl(int currentStep, string stepKey)
        {
            if (string.IsNullOrEmpty(stepKey))
            {
                return string.Empty;
            }
            if (currentStep == 0)
            {
                currentStep = 1;
            }
            string redirectQuery = string.Empty;
            if (HttpContext.Current != null)
            {
                HttpContext context = HttpContext.Current;
                // Keys keep their order and casing, and null keys from values without a name are
                // dropped. The step key, matched ignoring case, gets the new number in place of
                // its old value.
                foreach (string key in context.Request.QueryString.AllKeys)
                {
                    if (key != null)
                    {
                        if (key.Equals(stepKey, StringComparison.OrdinalIgnoreCase))
                        {
                            redirectQuery = string.Format("{0}&{1}={2}", redirectQuery, key, currentStep);
                        }
                        else
                        {
                            redirectQuery = string.Format("{0}&{1}={2}", redirectQuery, key, HttpUtility.UrlEncode(context.Request.QueryString[key]));
                        }
                    }
                }
                // Removes the "&" that the first format call puts in front of the first pair.
                redirectQuery = redirectQuery.Trim("&".ToCharArray());
                // Appends the step key when its text occurs nowhere in the rebuilt query, found by
                // a plain substring search. With an empty query the result keeps a leading "&",
                // e.g. "page.aspx?&step=2".
                if (redirectQuery.IndexOf(stepKey, StringComparison.OrdinalIgnoreCase) < 0)
                {
                    redirectQuery = string.Format("{0}&{1}={2}", redirectQuery, stepKey, currentStep);
                }
                // Replaces everything from the current URI's "?" with the new query:
                // ".../page.aspx?id=7&step=2" with GetNextStepUrl(2, "step") gives
                // ".../page.aspx?id=7&step=3".
                if (context.Request.Url.AbsoluteUri.IndexOf(@"?", StringComparison.OrdinalIgnoreCase) > 0)
                {
                    redirectQuery = string.Format("{0}?{1}", context.Request.Url.AbsoluteUri.Remove(
                        context.Request.Url.AbsoluteUri.IndexOf(@"?", StringComparison.OrdinalIgnoreCase)), redirectQuery);
                }
                else
                {
                    redirectQuery = string.Format("{0}?{1}", context.Request.Url.AbsoluteUri, redirectQuery);
                }
            }
            // Without a request, the empty string is returned.
            return redirectQuery;
        }

        #endregion Sequence Steps Methods
    }
}
