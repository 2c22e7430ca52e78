/*
 * Sets up MVC routing and an Autofac container once at application start. Each HTTP request gets
 * its own lifetime scope, created on first use and kept in HttpContext.Items. Controllers and
 * their services are resolved from that scope. Application_EndRequest disposes the scope, and with
 * it the request's SqlConnection.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Mvc;
using System.Web.Routing;
using Autofac;
using Renmenex.ContentProperty.Services;

namespace Renmenex.ContentProperty.Web
{
    /// <summary>
    /// The application /ContentProperty: routes /{controller}/{action}/{id} and hands the
    /// controllers their services (one connection to DSN per request).
    /// </summary>
    public class MvcApplication : HttpApplication
    {
        protected void Application_Start()
        {
            // Keeps .axd handler requests out of controller routing.
            RouteTable.Routes.IgnoreRoute("{resource}.axd/{*pathInfo}");
            // For example, "/" maps to HomeController.Index, and "/Product/Edit/5" maps to
            // ProductController.Edit with id "5".
            RouteTable.Routes.MapRoute("Default", "{controller}/{action}/{id}",
                new { controller = "Home", action = "Index", id = UrlParameter.Optional });

            var builder = new ContainerBuilder();
            // One connection per lifetime scope, so per request. It is only constructed here, not
            // opened, and is disposed with the scope.
            builder.Register(c => new SqlConnection(ConfigurationManager.AppSettings["DSN"])).As<IDbConnection>().InstancePerLifetimeScope();
            builder.RegisterType<ContentPropertyService>().As<IContentPropertyService>().InstancePerLifetimeScope();
            builder.RegisterType<BaseContentPropertyService>().As<IBaseContentPropertyService>().InstancePerLifetimeScope();
            builder.RegisterType<XmlService>().As<IXmlService>().InstancePerLifetimeScope();
            builder.RegisterType<ObjectXmlService>().As<IObjectXmlService>().InstancePerLifetimeScope();
            builder.RegisterType<DataService>().As<IDataService>().InstancePerLifetimeScope();
            builder.RegisterType<LabellingService>().As<ILabellingService>().InstancePerLifetimeScope();
            builder.RegisterType<SettingService>().As<ISettingService>().InstancePerLifetimeScope();
            // Controllers get Autofac's default lifetime, a new instance per resolve. Types are
            // picked only if named ...Controller and implementing IController.
            builder.RegisterAssemblyTypes(typeof(MvcApplication).Assembly).Where(t => t.Name.EndsWith("Controller") && typeof(IController).IsAssignableFrom(t));
            DependencyResolver.SetResolver(new RequestScopeResolver(builder.Build()));
        }

        protected void Application_EndRequest()
        {
            // A request that resolved nothing never created a scope, so there is nothing to
            // dispose.
            var scope = Context.Items[RequestScopeResolver.ScopeKey] as IDisposable;
            if (scope != null) scope.Dispose();
        }

        /// <summary>
        /// Resolves from a lifetime scope of the current request, so the services of one request
        /// share its connection and the scope disposes it at the end.
        /// </summary>
        private class RequestScopeResolver : IDependencyResolver
        {
            internal const string ScopeKey = "Renmenex.ContentProperty.Web.RequestScope";
            private readonly IContainer _container;

            public RequestScopeResolver(IContainer container)
            {
                _container = container;
            }

            private ILifetimeScope Scope
            {
                get
                {
                    var context = HttpContext.Current;
                    // Outside a request, resolves come from the root container, so "per scope"
                    // services then live as long as the container.
                    if (context == null) return _container;
                    var scope = context.Items[ScopeKey] as ILifetimeScope;
                    if (scope == null) context.Items[ScopeKey] = scope = _container.BeginLifetimeScope();
                    return scope;
                }
            }

            public object GetService(Type serviceType)
            {
                // ResolveOptional gives null for unregistered types, which lets MVC fall back to
                // its own defaults.
                return Scope.ResolveOptional(serviceType);
            }

            public IEnumerable<object> GetServices(Type serviceType)
            {
                // Autofac answers IEnumerable<T> with every registration of T, or an empty
                // sequence when there is none.
                return (IEnumerable<object>)Scope.Resolve(typeof(IEnumerable<>).MakeGenericType(serviceType));
            }
        }
    }
}
