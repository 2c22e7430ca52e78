/*
 * Adds two MVC global filters: one that logs exceptions, and the standard HandleErrorAttribute.
 */
using System.Web;
using System.Web.Mvc;
using Renmenex.SurveyManagement.UI.Filters;

namespace Renmenex.SurveyManagement.UI
{
    public class FilterConfig
    {
        public static void RegisterGlobalFilters(GlobalFilterCollection filters)
        {
            filters.Add(new GlobalExceptionFilterAttribute());
            filters.Add(new HandleErrorAttribute());
        }
    }
}
