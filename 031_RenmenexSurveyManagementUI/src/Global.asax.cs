/*
 * ASP.NET application class. At startup it registers areas, Web API routes, MVC global filters and
 * MVC routes, in that order. On each authentication request it builds the security principal. It
 * also resolves assemblies the runtime cannot find by loading them from a folder named in
 * configuration.
 */
using System;
using System.Web;
using System.Web.Http;
using System.Web.Mvc;
using System.Web.Mvc.Ajax;
using System.Web.Routing;
using Renmenex.ContentUpdate;
using System.Reflection;
using System.Configuration;
using System.IO;
using Renmenex.SurveyManagement.UI.Filters;
using NPOI.SS.Formula;

namespace Renmenex.SurveyManagement.UI
{
    public class MvcApplication : System.Web.HttpApplication
    {
        protected void Application_Start()
        {
            AreaRegistration.RegisterAllAreas();

            WebApiConfig.Register(GlobalConfiguration.Configuration);
            FilterConfig.RegisterGlobalFilters(GlobalFilters.Filters);
            RouteConfig.RegisterRoutes(RouteTable.Routes);
            // The resolver handles only loads that fail after this line runs.
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);
        }

        protected void Application_AuthenticateRequest(object sender, EventArgs e)
        {
            // Create Principal with permissions
            Security.CreatePrincipal();
        }

        protected static Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            // Uses the simple name before the first comma, so "Foo, Version=..., Culture=neutral"
            // loads Foo.dll from PathForCUBin. A missing setting or file makes the load throw.
            string binPath = ConfigurationManager.AppSettings["PathForCUBin"];

            // param : current folder or Bin folder path
            return Assembly.LoadFrom(Path.Combine(binPath, args.Name.Split(',')[0] + ".dll"));
        }

        /// <summary>
        /// Returns the folder of the executing assembly. CodeBase is a file URI, so its path is
        /// unescaped, for example turning %20 into a space.
        /// </summary>
        protected static string AssemblyDirectory()
        {
            string codeBase = Assembly.GetExecutingAssembly().CodeBase;
            UriBuilder uri = new UriBuilder(codeBase);
            string path = Uri.UnescapeDataString(uri.Path);
            return Path.GetDirectoryName(path);
        }
    }
}
