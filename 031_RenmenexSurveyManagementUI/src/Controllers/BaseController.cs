/*
 * Extension methods that read language, paging, sorting and filter values from the current
 * request's query string. One set serves Web API controllers and the other serves MVC controllers.
 * Each Web API reader uses only the first pair whose key matches exactly. It keeps its default
 * only when that key is absent, because a failed TryParse overwrites the out value. The MVC
 * readers use Request.QueryString and return 0 when Request is null.
 */
using Renmenex.ContentUpdate;
using System.Linq;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using System.Web.Mvc;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public static class ApiControllerExtensions
    {
        public static int GetLanguageId(this ApiController self)
        {
            var languageId = 0;

            // Only the first "language" pair is read. A value that does not parse gives 0.
            foreach (var nvp in self.Request.GetQueryNameValuePairs().Where(nvp => nvp.Key == "language"))
            {
                int.TryParse(nvp.Value, out languageId);
                break;
            }

            return languageId;
        }

        public static int GetcurrentPage(this ApiController self)
        {
            // The default of 1 survives only when currentPage is absent. For example,
            // "?currentPage=x" returns 0, because int.TryParse writes 0 to its out argument on
            // failure.
            var currentPage = 1;

            foreach (var nvp in self.Request.GetQueryNameValuePairs().Where(nvp => nvp.Key == "currentPage"))
            {
                int.TryParse(nvp.Value, out currentPage);
                break;
            }

            return currentPage;
        }

        public static int GetItemsPerPage(this ApiController self)
        {
            // As with currentPage, the default of 1 holds only when the key is missing, and an
            // unparsable value yields 0.
            var itemsPerPage = 1;

            foreach (var nvp in self.Request.GetQueryNameValuePairs().Where(nvp => nvp.Key == "itemsPerPage"))
            {
                int.TryParse(nvp.Value, out itemsPerPage);
                break;
            }

            return itemsPerPage;
        }

        public static bool GetSortDirection(this ApiController self)
        {
            // bool.TryParse accepts "true" or "false" in any casing. Any other text gives false.
            var sortDirection = false;

            foreach (var nvp in self.Request.GetQueryNameValuePairs().Where(nvp => nvp.Key == "sortDirection"))
            {
                bool.TryParse(nvp.Value, out sortDirection);
                break;
            }

            return sortDirection;
        }

        public static string GetSortBy(this ApiController self)
        {
            // The raw query value is returned as is, with no parsing, or an empty string when
            // sortBy is missing.
            var sortBy = "";

            foreach (var nvp in self.Request.GetQueryNameValuePairs().Where(nvp => nvp.Key == "sortBy"))
            {
                sortBy = nvp.Value;
                break;
            }
            return sortBy;
        }

        public static string GetWhere(this ApiController self)
        {
            var where = "";

            foreach (var nvp in self.Request.GetQueryNameValuePairs().Where(nvp => nvp.Key == "where"))
            {
                where = nvp.Value;
                break;
            }
            return where;
        }
    }

    public static class ControllerExtensions
    {
        /// <summary>
        /// The MVC variant reads the key "lang", not "language" as the Web API variant does.
        /// </summary>
        public static int GetLanguageId(this Controller self)
        {
            int languageId = 0;

            if (self.Request != null && self.Request.QueryString["lang"] != null)
                int.TryParse(self.Request.QueryString["lang"], out languageId);

            return languageId;
        }

        public static int GetContactId(this Controller self)
        {
            // The value comes from Identity.ContactId and does not depend on the controller or the
            // request.
            return Identity.ContactId;
        }

        public static int GetSummaryId(this Controller self)
        {
            int surveySummaryId = 0;

            // The value is 0 when Request is null, SummaryId is missing, or its value is not an
            // integer.
            if (self.Request != null && self.Request.QueryString["SummaryId"] != null)
                int.TryParse(self.Request.QueryString["SummaryId"], out surveySummaryId);

            return surveySummaryId;
        }
    }
}
