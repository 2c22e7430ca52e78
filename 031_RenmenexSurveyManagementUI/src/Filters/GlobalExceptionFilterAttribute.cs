/*
 * MVC exception filter that writes each action exception to DevLog with the controller type name,
 * the action name and the exception message. It does not set ExceptionHandled, so handling is left
 * to the other filters.
 */
using Renmenex.ContentUpdate;
using System;
using System.Linq;
using System.Web;
using System.Web.Mvc;

namespace Renmenex.SurveyManagement.UI.Filters
{
    public class GlobalExceptionFilterAttribute : FilterAttribute, IExceptionFilter
    {
        public void OnException(ExceptionContext filterContext)
        {
            string actionName = filterContext.RouteData.Values["action"].ToString();
            var controller = filterContext.Controller.GetType();
            // Looks up a public method whose name matches the route action, ignoring case, so the
            // log uses the method's own casing. If none matches, the route value is logged.
            var actionMethod = controller.GetMethods().FirstOrDefault(m => string.Equals(m.Name, actionName, StringComparison.OrdinalIgnoreCase));
            var method = actionMethod != null ? actionMethod.Name : actionName;
            DevLog.Write(controller.Name, "", method, filterContext.Exception.Message);
        }
    }
}
