/*
 * Renders a partial view into a string instead of the response, using the controller's own
 * context, ViewData and TempData. An empty view name falls back to the current "action" route
 * value. The model is assigned to the controller's ViewData, so it stays set after the call.
 */
using System.IO;
using System.Web.Mvc;

namespace Renmenex.ContentProperty.Web.Lib
{
    public static class MvcHelper
    {
        public static string RenderPartialViewToString(this Controller controller, string viewName, object model)
        {
            if (string.IsNullOrEmpty(viewName))
                viewName = controller.ControllerContext.RouteData.GetRequiredString("action");
            controller.ViewData.Model = model;

            using (var sw = new StringWriter())
            {
                ViewEngineResult viewResult = ViewEngines.Engines.FindPartialView(controller.ControllerContext, viewName);
                var viewContext = new ViewContext(controller.ControllerContext, viewResult.View, controller.ViewData, controller.TempData, sw);
                viewResult.View.Render(viewContext, sw);

                return sw.GetStringBuilder().ToString();
            }
        }
    }
}
