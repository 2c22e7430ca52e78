/*
 * Sets up MVC URL routing. Requests for .axd and .ashx handlers bypass MVC, and everything else
 * maps to controller/action/id, defaulting to Home/Index with id optional.
 */
using System.Web.Mvc;
using System.Web.Routing;

namespace Renmenex.SurveyManagement.UI
{
    public class RouteConfig
    {
        public static void RegisterRoutes(RouteCollection routes)
        {
            routes.IgnoreRoute("{resource}.axd/{*pathInfo}");
            // Routing anchors the constraint, so it matches URLs that end in .ashx or that
            // continue with .ashx/ followed by more path.
            routes.IgnoreRoute("{*allashx}", new { allashx = @".*\.ashx(/.*)?" });

            routes.MapRoute(
                "Default", // Route name
                "{controller}/{action}/{id}", // URL with parameters
                new { controller = "Home", action = "Index", id = UrlParameter.Optional } // Parameter defaults
            );
        }
    }
}
