using System.Web.Http;

namespace Renmenex.SurveyManagement.UI
{
    public static class WebApiConfig
    {
        /// <summary>
        /// ActionApi is tried first. Web API anchors the id constraint, so only an absent id or one with no digit
        /// match, e.g. "abc" but not "12" or "a1".
        /// </summary>
        public static void Register(HttpConfiguration config)
        {
            // Map the web API route to the /api/ sub directory with an action parameter.
            config.Routes.MapHttpRoute(
                name: "ActionApi",
                routeTemplate: "api/{controller}/{action}/{id}",
                defaults: new { id = RouteParameter.Optional },
                constraints: new { id = @"[^0-9]*" }
                );


            // Serves api/{controller} and api/{controller}/{id}, with the action chosen by the
            // HTTP verb.
            config.Routes.MapHttpRoute(
                name: "DefaultApi",
                routeTemplate: "api/{controller}/{id}",
                defaults: new { id = RouteParameter.Optional }
                );
        }
    }
}
